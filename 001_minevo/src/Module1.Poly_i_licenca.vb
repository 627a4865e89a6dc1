Imports System.Drawing
Imports System.Windows.Forms

Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Text
Imports System.ComponentModel
Imports System.Management

Imports System.Runtime.Serialization.Formatters


Imports System.Runtime.Serialization.Formatters.Binary

Imports System.Data.OleDb
Imports System.Uri

Imports Bricscad.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Bricscad.ApplicationServices.Application

Imports Teigha.Runtime
Imports Teigha.Colors
Imports Teigha.Geometry
Imports Teigha.DatabaseServices

Imports Newtonsoft.Json
Imports Newtonsoft

Partial Module Module1

#Region "TOOLS DISKA"
    ''' <summary>
    ''' Turns each ESScad-tagged Line whose XData marks it as a pipe profile into a two-vertex
    ''' polyline with a width, after erasing the polylines that the previous run drew. It also
    ''' checks licences against a web service and reads the volume serial of the drive the add-in
    ''' runs from. CRTAJ_POLY calls brisi_POLY first, then tags every new polyline with
    ''' "ElneVo_ZONA" XData so that the next brisi_POLY call can find and erase it. prov_lic and
    ''' prov_lic_geomodul differ only in the feature name they send, and both fall back to
    ''' GetDriveSerialNumber when the first identifier gets no match.
    ''' </summary>
    Public Sub CRTAJ_POLY()
        ' Width in millimetres typed by the user; 0 means the width is taken from the pipe data in
        ' each line's XData.
        Dim DEBLJ_POLY As Integer
        ' 0 sends each new polyline to the bottom of the draw order; any other value leaves the
        ' draw order unchanged.
        Dim KOJA_LAYER_POLY As Integer

        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = doc.Database

        ' Every XData value is kept as text, so "0" is the value used when the line's XData is
        ' shorter than the position that would fill it.
        Dim vrsta_profila As String = "0"
        Dim vrsta_profila23 As String = "0"
        Dim GLAVNA_NET_SIRINA_CIJEVI As String = "0"
        Dim GLAVNA_DN_CIJEVI As String = "0"
        Dim staza_S_cijevi As String = "0"
        Dim staza_M_cijevi As String = "0"
        Dim staza_L_cijevi As String = "0"
        Dim minimalni_radijus As String = "0"
        Dim optimalni_radijus As String = "0"
        Dim maksimalni_radijus As String = "0"
        Dim DEBLJ_PLASTIFIKATORA As String = "0"
        Dim najmanji_broj_palet As String = "0"

        Dim najveci_broj_palet As String = "0"
        Dim maksimalni_kut_lomljenja_cijevi As String = "0"

        Dim sirina_cijevi_za_prikaz_u_profilu As String = "0"
        Dim debljina_cijevi_za_prikaz_u_profilu As String = "0"
        Dim DELTA_XD As String = "0"
        Dim DELTA_YD As String = "0"
        Dim DELTA_XLD As String = "0"
        Dim DELTA_YLD As String = "0"
        Dim BROJ_STUBOVA_ODR_RODN As String = "0"
        Dim BROJ_STUBOVA_ODR_KOL As String = "0"
        Dim DEBRIS_COVER As String = "0"
        Dim DEBRIS_FANG As String = "0"

        Dim DELTA_X_SIDEMILL As String = "0"
        Dim DELTA_Y_SIDEMILL As String = "0"
        Dim DIST_UZDUZ_C As String = "0"
        Dim DIST_POPRIJECNO_C As String = "0"
        Dim KLIRENS_C As String = "0"
        Dim DN_C As String = "0"
        Dim D_PERF_C As String = "0"
        Dim DELTAHOP_C As String = "0"
        Dim OD_ID As String = "0"  'IZBOR DALI JE OD ILI ID

        Dim GLAVNA_NET_SIRINA_CIJEVI1 As String = "0"

        Try

            Dim pWidth As Double

            ' Negative input is refused and zero is accepted, because zero selects the width from
            ' the XData.
            Dim pio = New PromptIntegerOptions("")

            pio.Message = vbCrLf & "Upisite debljinu polilinija u milimetrima: "
            pio.AllowZero = True
            pio.AllowNegative = False
            pio.AllowNone = False
            'Get the result
            Dim k = doc.Editor.GetInteger(pio)

            ' A cancelled or failed prompt ends the command without erasing or drawing anything.
            If k.Status <> PromptStatus.OK Then
            Else
                ' The old polylines are erased and committed at this point, so cancelling the next
                ' prompt leaves the drawing with none.
                brisi_POLY()

                DEBLJ_POLY = k.Value


                Dim pio11 = New PromptIntegerOptions("")

                pio11.Message = vbCrLf & "Zelite li da polilinije budu u pozadini (0 = da, 1 = ne):"
                pio11.AllowZero = True
                pio11.AllowNegative = False
                pio11.AllowNone = False
                'Get the result
                Dim k11 = doc.Editor.GetInteger(pio11)

                ' Cancelling here returns before the drawing transaction starts, so only the
                ' erasure from brisi_POLY has taken effect.
                If k11.Status <> PromptStatus.OK Then
                    Return
                End If
                KOJA_LAYER_POLY = k11.Value

                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Dim ids As New ObjectIdCollection()
                    Dim my_filter(1) As TypedValue

                    ' Selects Line entities that carry XData registered to "ESScad"; other entity
                    ' types and untagged lines are not selected.
                    my_filter.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)
                    my_filter.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 1)

                    Dim acSSPrompt As PromptSelectionResult
                    Dim acSSet As SelectionSet
                    Dim sf As SelectionFilter
                    sf = New SelectionFilter(my_filter)

                    Dim ed As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

                    ' SelectAll runs without user picking, so every matching line in the drawing
                    ' is processed.
                    acSSPrompt = ed.SelectAll(sf)

                    ' When nothing matches, no polyline is drawn, and the empty transaction is
                    ' still committed below.
                    If acSSPrompt.Status = PromptStatus.OK Then

                        acSSet = acSSPrompt.Value
                        ids = New ObjectIdCollection(acSSet.GetObjectIds())

                        For Each id As Object In ids
                            Dim dbo As Entity = acTrans.GetObject(id, OpenMode.ForWrite)

                            ' The "ESScad" registration is checked for each selected line and is
                            ' added only if it is missing.
                            Dim acRegAppTbl As RegAppTable
                            acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                            If acRegAppTbl.Has("ESScad") = False Then

                                ' To change the RegAppTable we must upgrade it to OpenMode.ForWrite

                                acRegAppTbl.UpgradeOpen()

                                ' Now we add a new record for our application

                                ' and add it to the table and the transaction

                                Dim acRegAppTblRec As RegAppTableRecord
                                acRegAppTblRec = New RegAppTableRecord()
                                acRegAppTblRec.Name = "ESScad"

                                acRegAppTbl.Add(acRegAppTblRec)

                                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)

                            End If


                            ' The filter already limits the selection to lines, so this test only
                            ' guards the cast on the next lines.
                            If TypeOf dbo Is Line Then
                                Dim i As Integer

                                Dim polyline As Line = dbo
                                Dim Point1 As Point3d
                                Dim Point2 As Point3d

                                i = 0

                                ' The buffer starts with the 1001 application-name entry at
                                ' position 0, so the values read below start at position 1.
                                Dim rb As ResultBuffer = dbo.GetXDataForApplication("ESScad")

                                ' A selected line without ESScad XData ends the whole command: the
                                ' transaction is disposed without a commit, so no polyline from
                                ' this pass is kept.
                                If rb Is Nothing Then
                                    acRegAppTbl.Dispose()
                                    acTrans.Dispose()
                                    Return
                                End If

                                ' Each value is taken by its position in the buffer, e.g. position
                                ' 2 is the profile kind tested against "CIJEV" and position 5 is
                                ' the pipe DN.
                                For Each tv As TypedValue In rb
                                    If i = 1 Then vrsta_profila23 = tv.Value.ToString
                                    If i = 2 Then vrsta_profila = tv.Value.ToString
                                    If i = 3 Then GLAVNA_NET_SIRINA_CIJEVI1 = tv.Value.ToString
                                    If i = 4 Then GLAVNA_NET_SIRINA_CIJEVI = tv.Value.ToString
                                    If i = 5 Then GLAVNA_DN_CIJEVI = tv.Value.ToString
                                    If i = 6 Then staza_S_cijevi = tv.Value.ToString
                                    If i = 7 Then staza_M_cijevi = tv.Value.ToString
                                    If i = 8 Then staza_L_cijevi = tv.Value.ToString
                                    If i = 9 Then minimalni_radijus = tv.Value.ToString
                                    If i = 10 Then optimalni_radijus = tv.Value.ToString
                                    If i = 11 Then maksimalni_radijus = tv.Value.ToString
                                    If i = 12 Then DEBLJ_PLASTIFIKATORA = tv.Value.ToString
                                    If i = 13 Then najmanji_broj_palet = tv.Value.ToString
                                    If i = 14 Then najveci_broj_palet = tv.Value.ToString
                                    If i = 15 Then maksimalni_kut_lomljenja_cijevi = tv.Value.ToString
                                    If i = 16 Then sirina_cijevi_za_prikaz_u_profilu = tv.Value.ToString
                                    ' Position 29 is also read into DIST_POPRIJECNO_C further
                                    ' down, so both variables get the same text.
                                    If i = 29 Then debljina_cijevi_za_prikaz_u_profilu = tv.Value.ToString
                                    If i = 18 Then DELTA_XD = tv.Value.ToString
                                    If i = 19 Then DELTA_YD = tv.Value.ToString
                                    If i = 20 Then DELTA_XLD = tv.Value.ToString
                                    If i = 21 Then DELTA_YLD = tv.Value.ToString
                                    If i = 22 Then BROJ_STUBOVA_ODR_RODN = tv.Value.ToString
                                    If i = 23 Then BROJ_STUBOVA_ODR_KOL = tv.Value.ToString
                                    If i = 24 Then DEBRIS_COVER = tv.Value.ToString
                                    If i = 25 Then DEBRIS_FANG = tv.Value.ToString
                                    If i = 26 Then DELTA_X_SIDEMILL = tv.Value.ToString
                                    If i = 27 Then DELTA_Y_SIDEMILL = tv.Value.ToString
                                    If i = 28 Then DIST_UZDUZ_C = tv.Value.ToString
                                    If i = 29 Then DIST_POPRIJECNO_C = tv.Value.ToString
                                    If i = 30 Then KLIRENS_C = tv.Value.ToString
                                    If i = 31 Then DN_C = tv.Value.ToString
                                    If i = 32 Then D_PERF_C = tv.Value.ToString
                                    If i = 33 Then DELTAHOP_C = tv.Value.ToString
                                    ' OD_ID is read from position 30 and is expected to hold "ID"
                                    ' or "OD"; KLIRENS_C gets the same value.
                                    If i = 30 Then OD_ID = tv.Value.ToString

                                    i = i + 1

                                Next

                                ' The text of 0.6 in the current culture shows the decimal
                                ' separator: "0.6" means a dot, so commas in the XData are turned
                                ' into dots before CDbl parses them, e.g. "110,5" becomes "110.5".
                                Dim xx As Double = 0.6
                                If Mid(xx.ToString, 2, 1) = "." Then

                                    vrsta_profila = vrsta_profila.Replace(",", ".")
                                    GLAVNA_DN_CIJEVI = GLAVNA_DN_CIJEVI.Replace(",", ".")
                                    najmanji_broj_palet = najmanji_broj_palet.Replace(",", ".")
                                    najveci_broj_palet = najveci_broj_palet.Replace(",", ".")
                                    maksimalni_kut_lomljenja_cijevi = maksimalni_kut_lomljenja_cijevi.Replace(",", ".")
                                    sirina_cijevi_za_prikaz_u_profilu = sirina_cijevi_za_prikaz_u_profilu.Replace(",", ".")
                                    debljina_cijevi_za_prikaz_u_profilu = debljina_cijevi_za_prikaz_u_profilu.Replace(",", ".")

                                    BROJ_STUBOVA_ODR_RODN = BROJ_STUBOVA_ODR_RODN.Replace(",", ".")
                                    BROJ_STUBOVA_ODR_KOL = BROJ_STUBOVA_ODR_KOL.Replace(",", ".")
                                    DEBRIS_COVER = DEBRIS_COVER.Replace(",", ".")
                                    DEBRIS_FANG = DEBRIS_FANG.Replace(",", ".")

                                    DELTA_X_SIDEMILL = DELTA_X_SIDEMILL.Replace(",", ".")
                                    DELTA_Y_SIDEMILL = DELTA_Y_SIDEMILL.Replace(",", ".")

                                    DIST_UZDUZ_C = DIST_UZDUZ_C.Replace(",", ".")
                                    DIST_POPRIJECNO_C = DIST_POPRIJECNO_C.Replace(",", ".")
                                    KLIRENS_C = KLIRENS_C.Replace(",", ".")

                                    DN_C = DN_C.Replace(",", ".")
                                    D_PERF_C = D_PERF_C.Replace(",", ".")
                                    DELTAHOP_C = DELTAHOP_C.Replace(",", ".")

                                    OD_ID = OD_ID.Replace(",", ".")

                                End If

                                ' For a comma culture ("0,6"), dots become commas instead, so
                                ' "110.5" turns into "110,5" and CDbl reads it as 110.5 rather
                                ' than failing or misreading it.
                                Dim xx1 As Double = 0.6
                                If Mid(xx1.ToString, 2, 1) = "," Then

                                    vrsta_profila = vrsta_profila.Replace(".", ",")
                                    GLAVNA_DN_CIJEVI = GLAVNA_DN_CIJEVI.Replace(".", ",")
                                    najmanji_broj_palet = najmanji_broj_palet.Replace(".", ",")
                                    najveci_broj_palet = najveci_broj_palet.Replace(".", ",")
                                    maksimalni_kut_lomljenja_cijevi = maksimalni_kut_lomljenja_cijevi.Replace(".", ",")
                                    sirina_cijevi_za_prikaz_u_profilu = sirina_cijevi_za_prikaz_u_profilu.Replace(".", ",")
                                    debljina_cijevi_za_prikaz_u_profilu = debljina_cijevi_za_prikaz_u_profilu.Replace(".", ",")

                                    BROJ_STUBOVA_ODR_RODN = BROJ_STUBOVA_ODR_RODN.Replace(".", ",")
                                    BROJ_STUBOVA_ODR_KOL = BROJ_STUBOVA_ODR_KOL.Replace(".", ",")
                                    DEBRIS_COVER = DEBRIS_COVER.Replace(".", ",")
                                    DEBRIS_FANG = DEBRIS_FANG.Replace(".", ",")

                                    DELTA_X_SIDEMILL = DELTA_X_SIDEMILL.Replace(".", ",")
                                    DELTA_Y_SIDEMILL = DELTA_Y_SIDEMILL.Replace(".", ",")

                                    DIST_UZDUZ_C = DIST_UZDUZ_C.Replace(".", ",")
                                    DIST_POPRIJECNO_C = DIST_POPRIJECNO_C.Replace(".", ",")
                                    KLIRENS_C = KLIRENS_C.Replace(".", ",")

                                    DN_C = DN_C.Replace(".", ",")
                                    D_PERF_C = D_PERF_C.Replace(".", ",")
                                    DELTAHOP_C = DELTAHOP_C.Replace(".", ",")

                                    OD_ID = OD_ID.Replace(".", ",")

                                End If

                                'AKO JE PROFIL ZA CIJEVI ONDA UMJESTO DEBLJINE POLYLINIJA UZMI VRIJEDNOSTI IZ TABELE
                                If vrsta_profila = "CIJEV" Then
                                    ' Lines whose profile kind is not exactly "CIJEV" get no
                                    ' polyline.
                                    pWidth = 0

                                    ' A typed width overrides the XData; a typed 0 means the width
                                    ' is computed from the DN and the wall thickness.
                                    If DEBLJ_POLY = 0 Then

                                        ' Millimetres are scaled to drawing units by 0.001, e.g.
                                        ' DN 110 gives a width of 0.11; this stays the width when
                                        ' OD_ID is neither "ID" nor "OD".
                                        pWidth = CDbl(GLAVNA_DN_CIJEVI) * 0.001

                                        Dim OD_ID1 As String = "ID"
                                        Dim DEBLJINA_CIJEVI As String = "0"
                                        If OD_ID = "ID" Then
                                            OD_ID1 = "ID"
                                        End If
                                        If OD_ID = "OD" Then
                                            OD_ID1 = "OD"
                                        End If

                                        ' "ID" means the DN is an inner diameter, so two wall
                                        ' thicknesses are added; "OD" means the DN is already the
                                        ' outer size.
                                        If OD_ID = "ID" Or OD_ID = "OD" Then
                                            DEBLJINA_CIJEVI = debljina_cijevi_za_prikaz_u_profilu
                                            If OD_ID = "ID" Then
                                                ' Example: DN "100" with a wall of "5" gives 0.1 +
                                                ' 0.005 * 2 = 0.11; the wall string is converted
                                                ' implicitly using the current culture, which the
                                                ' earlier separator swap allows for.
                                                pWidth = CDbl(GLAVNA_DN_CIJEVI) * 0.001 + (DEBLJINA_CIJEVI * 0.001 * 2)
                                            Else
                                                pWidth = CDbl(GLAVNA_DN_CIJEVI) * 0.001
                                            End If
                                        Else
                                            DEBLJINA_CIJEVI = "0"
                                        End If

                                    Else
                                        ' Example: 200 typed at the prompt gives 0.2 for every
                                        ' pipe line, whatever its DN.
                                        pWidth = DEBLJ_POLY * 0.001
                                    End If

                                    ' Errors while drawing one polyline are reported and the loop
                                    ' continues with the next line, so the others are still
                                    ' committed.
                                    Try
                                        Dim zt As BlockTableRecord = TryCast(acTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                                        ' Vertices are projected onto the world XY plane, so any Z
                                        ' of the line's ends is dropped and the elevation is set
                                        ' to 0 below.
                                        Dim plane = New Plane(Point3d.Origin, Vector3d.ZAxis)

                                        Dim pc As New Point3dCollection()
                                        Dim pline As New Polyline()
                                        ' SetDatabaseDefaults puts the polyline on the current
                                        ' layer; only the colour index is copied from the source
                                        ' line.
                                        pline.SetDatabaseDefaults(acCurDb)
                                        pline.ColorIndex = polyline.ColorIndex

                                        Point1 = polyline.StartPoint
                                        pc.Add(Point1)

                                        Point2 = polyline.EndPoint
                                        pc.Add(Point2)

                                        Dim i1 As Integer = 0
                                        i1 = 0
                                        ' Exactly two vertices are added, the line's start and end
                                        ' points, each with the same start and end width, so the
                                        ' band has a constant width.
                                        While (i1 < 1 + 1)
                                            pline.AddVertexAt(i1, pc(i1).Convert2d(plane), 0, 0, 0)
                                            pline.SetStartWidthAt(i1, pWidth)
                                            pline.SetEndWidthAt(i1, pWidth)

                                            i1 = i1 + 1
                                        End While

                                        'Polylinija ne okružuje stvarni kraj, pa je stoga nezatvorena
                                        pline.Closed = False
                                        pline.Elevation = 0

                                        ' The polyline has to be appended to the space before it
                                        ' is added to the transaction, and before its XData and
                                        ' draw order are set.
                                        Dim ObjectId As ObjectId = zt.AppendEntity(pline)
                                        'Add the line to the transaction
                                        acTrans.AddNewlyCreatedDBObject(pline, True)

                                        Dim acRegAppTbl1 As RegAppTable
                                        acRegAppTbl1 = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                        ' The application name must be registered before XData
                                        ' under it can be attached to the polyline.
                                        If acRegAppTbl1.Has("ElneVo_ZONA") = False Then

                                            ' To change the RegAppTable we must upgrade it to OpenMode.ForWrite

                                            acRegAppTbl1.UpgradeOpen()

                                            ' Now we add a new record for our application
                                            ' and add it to the table and the transaction
                                            Dim acRegAppTblRec1 As RegAppTableRecord
                                            acRegAppTblRec1 = New RegAppTableRecord()
                                            acRegAppTblRec1.Name = "ElneVo_ZONA"

                                            acRegAppTbl1.Add(acRegAppTblRec1)

                                            acTrans.AddNewlyCreatedDBObject(acRegAppTblRec1, True)

                                        End If

                                        Dim xdata1(1) As TypedValue
                                        ' This tag is what brisi_POLY filters on, so every
                                        ' polyline drawn here is removed by the next run.
                                        xdata1(0) = New TypedValue(1001, "ElneVo_ZONA")

                                        ' The "0" value is written but is not read by any code
                                        ' shown here.
                                        xdata1(1) = New TypedValue(1000, "0")

                                        Dim rb1 As ResultBuffer = New ResultBuffer(xdata1)
                                        pline.XData = rb1

                                        ' Only a 0 answer to the background prompt changes the
                                        ' draw order.
                                        If KOJA_LAYER_POLY = 0 Then


                                            Dim acDrawOrderTable As DrawOrderTable
                                            acDrawOrderTable = acTrans.GetObject(zt.DrawOrderTableId, OpenMode.ForWrite)

                                            'Draworder zone to background
                                            Dim ids1 As New ObjectIdCollection()
                                            ids1.Add(ObjectId)
                                            ' MoveToBottom puts the new polyline under the other
                                            ' entities of the space, so the source line stays
                                            ' visible on top of it.
                                            acDrawOrderTable.MoveToBottom(ids1)

                                        End If

                                    Catch ex As System.Exception
                                        ' The message includes the exception text; the source line
                                        ' is skipped and no retry is made.
                                        doc.Editor.WriteMessage(vbCrLf & "Greska pri crtanju polilinije: " & ex.Message)

                                    End Try


                                End If


                            End If

                        Next

                    End If


                    ' A single commit saves every polyline, XData tag and draw-order change from
                    ' this pass together.
                    acTrans.Commit()


                End Using


            End If

        Catch ex As System.Exception
            ' Also catches exceptions from brisi_POLY and from the prompts, so the command never
            ' ends with an unhandled exception.
            doc.Editor.WriteMessage(vbCrLf & "Greska: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Erases every entity that SelectAll returns with "ElneVo_ZONA" XData, whatever its type,
    ''' layer or colour.
    ''' </summary>
    Public Sub brisi_POLY()

        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = doc.Database
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim ids1 As New ObjectIdCollection()
            Dim my_filter1(0) As TypedValue

            my_filter1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ElneVo_ZONA"), 0)

            Dim acSSPrompt1 As PromptSelectionResult
            Dim acSSet1 As SelectionSet
            Dim sf1 As SelectionFilter
            sf1 = New SelectionFilter(my_filter1)

            Dim ed1 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

            ' When no tagged entity exists, the status is not OK and nothing is erased; the commit
            ' below still runs.
            acSSPrompt1 = ed1.SelectAll(sf1)

            If acSSPrompt1.Status = PromptStatus.OK Then
                acSSet1 = acSSPrompt1.Value
                ids1 = New ObjectIdCollection(acSSet1.GetObjectIds())
                For Each id As Object In ids1
                    Dim dbo1 As Entity = acTrans.GetObject(id, OpenMode.ForWrite)

                    dbo1.Erase()
                Next

            End If


            ' Commits on its own, so the erasure holds even if the caller draws nothing
            ' afterwards.
            acTrans.Commit()

        End Using

    End Sub

    ''' <summary>
    ''' Returns "0" when the server lists at least one licence for the "elnevo" feature under either
    ''' identifier, otherwise "XXX"; there is no Try, so a failed COM creation, download or parse
    ''' throws to the caller.
    ''' </summary>
    Function prov_lic() As String

        Dim RESP As String
        ' Clears the VB error object before the late-bound COM calls below.
        Err().Number = 0

        Dim siri As Object
        ' The identifier comes from a late-bound COM object created by its ProgID, so it must be
        ' registered on the machine or this call throws.
        siri = CreateObject("ESSdllv20.klasa_racunanje1")

        Dim finSerial As String
        finSerial = siri.racunanje_bc1

        Dim POMCRC As String
        Dim email As String

        POMCRC = finSerial

        email = POM_SERVER_EMAIL

        Dim FNAME As String = "elnevo"

        ' The request URL is POM_SERVER_TEKST, then the identifier, "/", the feature name and an
        ' email filter query taken from POM_SERVER_EMAIL.
        Dim uri As Uri = New Uri(POM_SERVER_TEKST & POMCRC & "/" & FNAME & "?emailFilter=" & email)
        Dim client As Net.WebClient = New Net.WebClient()
        client.Encoding = Encoding.UTF8

        ' Asks for JSON, because the body is deserialised as an array of LicenseInfo.
        client.Headers.Add("Accept: application/json")
        Dim response As String = client.DownloadString(uri)
        Dim rootObjects As LicenseInfo() = JsonConvert.DeserializeObject(Of LicenseInfo())(response)
        ' Any non-empty array counts as licensed; the fields of LicenseInfo are not inspected.
        If rootObjects.Length >= 1 Then
            RESP = "0"
        Else
            ' Only when the COM identifier has no match is a second request made with the drive
            ' serial in its place.
            Dim SERIAL_BROJ = GetDriveSerialNumber()
            email = POM_SERVER_EMAIL
            uri = New Uri(POM_SERVER_TEKST & SERIAL_BROJ & "/" & FNAME & "?emailFilter=" & email)

            Dim client1 As Net.WebClient = New Net.WebClient()
            client1.Encoding = Encoding.UTF8

            client1.Headers.Add("Accept: application/json")
            Dim response1 As String = client1.DownloadString(uri)
            Dim rootObjects1 As LicenseInfo() = JsonConvert.DeserializeObject(Of LicenseInfo())(response1)

            If rootObjects1.Length >= 1 Then
                RESP = "0"
            Else
                ' "XXX" means neither identifier found a licence for this feature.
                RESP = "XXX"
            End If

        End If

        Return RESP

    End Function
    ''' <summary>
    ''' Same two-step check as prov_lic, sending "geomodul" instead of "elnevo" as the feature name.
    ''' </summary>
    Function prov_lic_geomodul() As String

        Dim RESP As String
        Err().Number = 0

        Dim siri As Object
        siri = CreateObject("ESSdllv20.klasa_racunanje1")

        Dim finSerial As String
        finSerial = siri.racunanje_bc1

        Dim POMCRC As String
        Dim email As String

        POMCRC = finSerial

        email = POM_SERVER_EMAIL

        Dim FNAME As String = "geomodul"

        Dim uri As Uri = New Uri(POM_SERVER_TEKST & POMCRC & "/" & FNAME & "?emailFilter=" & email)
        Dim client As Net.WebClient = New Net.WebClient()
        client.Encoding = Encoding.UTF8

        client.Headers.Add("Accept: application/json")
        Dim response As String = client.DownloadString(uri)
        Dim rootObjects As LicenseInfo() = JsonConvert.DeserializeObject(Of LicenseInfo())(response)
        If rootObjects.Length >= 1 Then
            RESP = "0"
        Else
            Dim SERIAL_BROJ = Module1.GetDriveSerialNumber()
            email = POM_SERVER_EMAIL
            uri = New Uri(POM_SERVER_TEKST & SERIAL_BROJ & "/" & FNAME & "?emailFilter=" & email)

            Dim client1 As Net.WebClient = New Net.WebClient()
            client1.Encoding = Encoding.UTF8

            client1.Headers.Add("Accept: application/json")
            Dim response1 As String = client1.DownloadString(uri)
            Dim rootObjects1 As LicenseInfo() = JsonConvert.DeserializeObject(Of LicenseInfo())(response1)

            If rootObjects1.Length >= 1 Then
                RESP = "0"
            Else
                RESP = "XXX"
            End If

        End If

        Return RESP

    End Function

    ''' <summary>
    ''' Uses the late-bound FileSystemObject to read the volume serial of the drive holding the
    ''' add-in's base directory.
    ''' </summary>
    Function GetDriveSerialNumber() As String
        Dim fs As Object
        Dim d As Object
        Dim sn As Long
        fs = CreateObject("Scripting.FileSystemObject")

        d = fs.GetDrive(fs.GetDriveName(System.AppDomain.CurrentDomain.BaseDirectory))
        With d
            ' A drive that is not ready, such as an empty removable drive, gives -1 instead of a
            ' serial.
            If .IsReady Then
                sn = .SerialNumber
            Else
                sn = -1
            End If
        End With

        d = Nothing
        fs = Nothing


        ' Hex of a Long, keeping the last eight digits: -1 gives "FFFFFFFFFFFFFFFF", so "FFFFFFFF"
        ' is returned; a short value such as 6699 gives "1A2B" with no zero padding.
        Return Right(Hex(sn), 8)
    End Function

    ''' <summary>
    ''' Hands the active drawing's Name to ESSULT17 of ess_v20_1.Class1 and does nothing else.
    ''' </summary>
    Public Sub POSALJI_UPIT()
        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim imeDwg = doc.Name

        ess_v20_1.Class1.ESSULT17(imeDwg)

    End Sub

#End Region
End Module
