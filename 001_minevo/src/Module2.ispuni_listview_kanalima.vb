' Fills and updates a channel list in a palette ListView from hidden circles in the drawing that
' carry extended data. The full rebuild reads channel numbers from "ESScad_KANAL" circles. For
' each channel it looks up a settings circle or creates one, derives a status image index from
' other marker circles, adds one row, and appends the same index to LISTA_slike_UZDUZNOG. The two
' update routines then find rows by channel number and change the image index in both the row and
' that list. They therefore assume the rebuild ran first, so the list and the ListView rows share
' order and count. Each routine also refreshes v19_PUTANJA through a late-bound COM object before
' touching the drawing.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Math
Imports ESSdllv20
Imports Teigha.Runtime
Imports ESSdll20.Admin
Imports System
Imports System.Net.Mail
Imports Newtonsoft.Json


Partial Module Module2


    ''' <summary>
    ''' Builds the channel list from hidden circles carrying "ElneVo_KANAL" extended data. Each
    ''' channel gets one row and one status entry in LISTA_slike_UZDUZNOG. A channel with no
    ''' settings circle gets one created with defaults.
    ''' </summary>
    Public Sub ispuni_listview_kanalima()
        ' Clears any error number left in the VB Err object before the routine starts.
        Err.Number = 0

        Dim p2 As Object
        ' Late-bound COM object; its ocitaj_putanju result is stored in the shared v19_PUTANJA on
        ' every call, so the path is read again each time the list is rebuilt.
        p2 = CreateObject("ESSdllv20.klasa_racunanje1")
        v19_PUTANJA = p2.ocitaj_putanju


        Dim pt1 As New ListViewItem
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim mydb As Database = doc.Database
        ' The status list and the ListView are emptied together so that position i in
        ' LISTA_slike_UZDUZNOG keeps matching row i, which both update routines below rely on when
        ' they index by row.
        LISTA_slike_UZDUZNOG.Clear()

        mypalleteWD.ListView1.Items.Clear()
        ' The row image indexes 0, 1 and 2 computed below are looked up in this image list.
        mypalleteWD.ListView1.SmallImageList = mypalleteWD.ImageList1

        ' One outer transaction covers every read plus any settings circle or registered
        ' application name created below; none of those additions are kept unless the Commit at
        ' the end is reached.
        Using Tr_ As Transaction = mydb.TransactionManager.StartTransaction

            Dim Lista_KANAL As New ObjectIdCollection
            Dim filList(1) As TypedValue
            ' Type filter plus application-name filter: only circles that carry extended data
            ' registered under "ESScad_KANAL" are selected.
            filList(0) = New TypedValue(DxfCode.Start, "Circle,")
            filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL")
            Dim filter As New SelectionFilter(filList)
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll scans the whole drawing without prompting the user; when nothing matches,
            ' the status is not OK and the ListView stays empty.
            Dim acPSR As PromptSelectionResult = ed.SelectAll(filter)

            If acPSR.Status = PromptStatus.OK Then

                Dim acSSet As SelectionSet
                acSSet = acPSR.Value
                Lista_KANAL = New ObjectIdCollection(acSSet.GetObjectIds())

                Dim obj As Object
                For Each obj In Lista_KANAL
                    ' Each channel circle is only read, so it is opened for read and never
                    ' upgraded.
                    Dim acEnt = CType(Tr_.GetObject(obj, OpenMode.ForRead), Entity)
                    Dim resBuf As ResultBuffer
                    Dim Broj_kanala_ As String
                    Dim counter As Int32
                    counter = 0
                    resBuf = acEnt.GetXDataForApplication("ESScad_KANAL")
                    ' Leaving here disposes the outer transaction without committing, so settings
                    ' circles created earlier in this run are discarded while the rows already
                    ' added stay in the ListView.
                    If resBuf Is Nothing Then
                        Tr_.Dispose()
                        Exit Sub
                    End If

                    Broj_kanala_ = ""

                    ' Item 0 of the buffer is the 1001 application-name entry, so counter 1 picks
                    ' the first data value, the channel number; any later values are passed over.
                    For Each xdValue As TypedValue In resBuf
                        If counter = 1 Then
                            Broj_kanala_ = xdValue.Value.ToString
                        End If
                        counter += 1
                    Next xdValue

                    ' A value without a semicolon names one channel; otherwise it is a
                    ' semicolon-separated list handled in the Else branch.
                    If InStr(1, Broj_kanala_, ";") = 0 Then

                        Broj_kanala_ = Broj_kanala_

                        ' An empty channel number yields no row and no settings circle.
                        If Broj_kanala_ <> "" Then

                            ' Defaults used when no settings circle exists yet; they are also the
                            ' values written into the newly created one, so a fresh channel shows
                            ' "Kanal_<number>" and "Mjesoviti".
                            Dim Lejer_kanala_ As String = "Kanal_" & Broj_kanala_
                            Dim medjuvrijeme_predah As String = "Mjesoviti"
                            Dim vrijeme_predaha As String = "0"

                            Dim Lista_KANAL_postavke As New ObjectIdCollection
                            'Filter
                            Dim filList1(1) As TypedValue
                            filList1(0) = New TypedValue(DxfCode.Start, "Circle,")
                            ' Each channel has its own application name, e.g. channel "7" is
                            ' looked up under "ESScad_KANAL_POSTAVKE_7", so settings of different
                            ' channels never match each other's filter.
                            filList1(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & Broj_kanala_)
                            Dim filter1 As New SelectionFilter(filList1)
                            Dim ed1 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                            Dim acPSR1 As PromptSelectionResult = ed1.SelectAll(filter1)

                            If acPSR1.Status = PromptStatus.OK Then

                                Dim acSSet1 As SelectionSet
                                acSSet1 = acPSR1.Value
                                Lista_KANAL_postavke = New ObjectIdCollection(acSSet1.GetObjectIds())

                                Dim obj1 As Object

                                ' If several settings circles match, each overwrites the three
                                ' values in turn, so the values of the last one read win.
                                For Each obj1 In Lista_KANAL_postavke

                                    Dim acEnt1 = CType(Tr_.GetObject(obj1, OpenMode.ForRead), Entity)

                                    Dim resBuf1 As ResultBuffer
                                    Dim counter1 As Int32
                                    counter1 = 0
                                    resBuf1 = acEnt1.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & Broj_kanala_)
                                    If resBuf1 Is Nothing Then
                                        Tr_.Dispose()
                                        Exit Sub
                                    End If

                                    For Each typedValue1 As TypedValue In resBuf1


                                        ' Positions 1 to 3 follow the 1001 name entry in the same
                                        ' order the creation branch writes them: layer name,
                                        ' interval mode, interval time.
                                        If counter1 = 1 Then
                                            Lejer_kanala_ = typedValue1.Value.ToString
                                        End If
                                        If counter1 = 2 Then
                                            medjuvrijeme_predah = typedValue1.Value.ToString
                                        End If
                                        If counter1 = 3 Then
                                            vrijeme_predaha = typedValue1.Value.ToString
                                        End If
                                        counter1 += 1
                                    Next typedValue1
                                Next obj1

                            Else
                                ' Creation branch: no settings circle exists yet for this channel,
                                ' so one is made with the defaults above.
                                Dim acBlkTbl As BlockTable
                                acBlkTbl = Tr_.GetObject(mydb.BlockTableId, _
                                                             OpenMode.ForRead)


                                Dim CurSpace As BlockTableRecord 'ovo je novi blocktablerecord u koji stavljamo linije
                                ' Model space is opened for write because the new circle is
                                ' appended to it.
                                CurSpace = Tr_.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                                             OpenMode.ForWrite)


                                Dim acRegAppTbl1 As RegAppTable
                                acRegAppTbl1 = Tr_.GetObject(mydb.RegAppTableId, OpenMode.ForRead)

                                ' Extended data can only be attached under a registered
                                ' application name, so the name is added to the RegAppTable when
                                ' missing; the table is upgraded to write only in that case.
                                If acRegAppTbl1.Has("ESScad_KANAL_POSTAVKE_" & Broj_kanala_) = False Then


                                    acRegAppTbl1.UpgradeOpen()
                                    Dim acRegAppTblRec2 As New RegAppTableRecord

                                    acRegAppTblRec2.Name = "ESScad_KANAL_POSTAVKE_" & Broj_kanala_
                                    'try to add the new RegAppTableRecord  
                                    acRegAppTbl1.Add(acRegAppTblRec2)
                                    Tr_.AddNewlyCreatedDBObject(acRegAppTblRec2, True)
                                End If

                                ' The settings circle only carries data: radius 2 at the origin,
                                ' invisible, on layer "ESS_RO".
                                Dim oCircle1 As New Circle

                                '  Set a default Layer, Color, etc.
                                oCircle1.SetDatabaseDefaults(mydb)
                                oCircle1.Center = New Point3d(0, 0, 0)
                                oCircle1.Radius = 2
                                oCircle1.Visible = False
                                oCircle1.Layer = "ESS_RO"
                                CurSpace.AppendEntity(oCircle1)
                                Tr_.AddNewlyCreatedDBObject(oCircle1, True)


                                Dim rb1 As ResultBuffer
                                ' Four entries: the 1001 application name followed by three 1000
                                ' strings, the layout the reading branch expects at positions 1, 2
                                ' and 3.
                                Dim typedValue1(3) As TypedValue
                                typedValue1.SetValue(New TypedValue(1001, "ESScad_KANAL_POSTAVKE_" & Broj_kanala_), 0)
                                typedValue1.SetValue(New TypedValue(1000, Lejer_kanala_), 1)
                                typedValue1.SetValue(New TypedValue(1000, medjuvrijeme_predah), 2)
                                typedValue1.SetValue(New TypedValue(1000, vrijeme_predaha), 3)
                                rb1 = New ResultBuffer(typedValue1)
                                oCircle1.XData = rb1

                            End If

                            ' Status becomes 0 by default. It becomes 1 if a "ElneVo_U<n>"
                            ' circle exists and 2 if a "ElneVo_UGASEN<n>" circle exists. The
                            ' second check runs last, so 2 wins when both exist. The value is used
                            ' as the image index in ImageList1.
                            Dim Ugasen_kanal_ As Integer = 0

                            ' This transaction, like the next one, opens no object and is disposed
                            ' without commit; the selection runs through the editor regardless.
                            Using Tr_1 As Transaction = mydb.TransactionManager.StartTransaction


                                Dim acSSPrompt1 As PromptSelectionResult
                                Dim acTypVal1(1) As TypedValue
                                Dim Lista_KANAL_ugasen1 As ObjectIdCollection
                                Lista_KANAL_ugasen1 = New ObjectIdCollection

                                ' For channel "5" the two lookups below use "ESScad_U5" and then
                                ' "ElneVo_UGASEN5".
                                acTypVal1(0) = New TypedValue(DxfCode.Start, "Circle,")

                                ' The application name filter matches the whole name, so
                                ' "ESScad_U5" does not match "ElneVo_UGASEN5".
                                acTypVal1(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" & Broj_kanala_)
                                Dim acSelFilt1 As New SelectionFilter(acTypVal1)
                                Dim acEd1 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                acSSPrompt1 = ed.SelectAll(acSelFilt1)

                                If acSSPrompt1.Status = PromptStatus.OK Then
                                    Ugasen_kanal_ = 1

                                End If
                                Tr_1.Dispose()

                            End Using

                            Using Tr_2 As Transaction = mydb.TransactionManager.StartTransaction

                                Dim acSSPrompt2 As PromptSelectionResult
                                Dim acTypVal2(1) As TypedValue
                                Dim Lista_KANAL_ugasen2 As ObjectIdCollection
                                Lista_KANAL_ugasen2 = New ObjectIdCollection

                                acTypVal2(0) = New TypedValue(DxfCode.Start, "Circle,")

                                acTypVal2(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ElneVo_UGASEN" & Broj_kanala_)
                                Dim acSelFilt2 As New SelectionFilter(acTypVal2)
                                Dim acEd2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                acSSPrompt2 = ed.SelectAll(acSelFilt2)

                                If acSSPrompt2.Status = PromptStatus.OK Then
                                    Ugasen_kanal_ = 2

                                End If
                                Tr_2.Dispose()
                            End Using

                            Dim index_ As Integer = Ugasen_kanal_
                            ' The status is appended in the same step as the row, keeping the list
                            ' and the ListView index-aligned.
                            LISTA_slike_UZDUZNOG.Add(index_)
                            Dim lvi As ListViewItem

                            'Id
                            lvi = mypalleteWD.ListView1.Items.Add(Broj_kanala_, index_)
                            ' Subitems hold the layer name and the interval mode; the interval
                            ' time is stored only in the settings circle and is not shown.
                            lvi.SubItems.Add(Lejer_kanala_)
                            lvi.SubItems.Add(medjuvrijeme_predah)
                        End If

                    Else
                        Dim Lista_kanalA() As String
                        ' Example: "3;5;" splits into "3", "5" and "", and the empty entry is
                        ' skipped below, giving two rows from one circle.
                        Lista_kanalA = Broj_kanala_.Split(";")
                        Dim y As Integer

                        For y = 0 To UBound(Lista_kanalA)

                            Dim Broj_kanala_1 As String = Lista_kanalA(y)
                            If Broj_kanala_1 = "" Then Continue For

                            Dim Lejer_kanala_ As String = "Kanal_" & Broj_kanala_1
                            Dim medjuvrijeme_predah As String = "Mjesoviti"
                            Dim vrijeme_predaha As String = "0"

                            ' Same lookup, creation and status steps as the single-channel branch,
                            ' repeated for each listed channel.
                            Dim Lista_KANAL_postavke As New ObjectIdCollection
                            'Filter------------------------------------------------------
                            Dim filList1(1) As TypedValue
                            filList1(0) = New TypedValue(DxfCode.Start, "Circle,")
                            filList1(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & Broj_kanala_1)
                            Dim filter1 As New SelectionFilter(filList1)
                            Dim ed1 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                            Dim acPSR1 As PromptSelectionResult = ed1.SelectAll(filter1)

                            If acPSR1.Status = PromptStatus.OK Then

                                Dim acSSet1 As SelectionSet
                                acSSet1 = acPSR1.Value
                                Lista_KANAL_postavke = New ObjectIdCollection(acSSet1.GetObjectIds())

                                Dim obj1 As Object

                                For Each obj1 In Lista_KANAL_postavke

                                    Dim acEnt1 = CType(Tr_.GetObject(obj1, OpenMode.ForRead), Entity)

                                    Dim resBuf1 As ResultBuffer
                                    Dim counter1 As Int32
                                    counter1 = 0
                                    resBuf1 = acEnt1.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & Broj_kanala_1)
                                    If resBuf1 Is Nothing Then
                                        ' Same early exit; disposing without commit drops every
                                        ' settings circle created so far in this run, including
                                        ' those for earlier list entries.
                                        Tr_.Dispose()
                                        Exit Sub
                                    End If

                                    For Each typedValue1 As TypedValue In resBuf1


                                        If counter1 = 1 Then
                                            Lejer_kanala_ = typedValue1.Value.ToString
                                        End If
                                        If counter1 = 2 Then
                                            medjuvrijeme_predah = typedValue1.Value.ToString
                                        End If
                                        If counter1 = 3 Then
                                            vrijeme_predaha = typedValue1.Value.ToString
                                        End If
                                        counter1 += 1
                                    Next typedValue1
                                Next obj1

                            Else
                                Dim acBlkTbl As BlockTable
                                acBlkTbl = Tr_.GetObject(mydb.BlockTableId, _
                                                             OpenMode.ForRead)


                                Dim CurSpace As BlockTableRecord 'ovo je novi blocktablerecord u koji stavljamo linije
                                CurSpace = Tr_.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), _
                                                             OpenMode.ForWrite)


                                Dim acRegAppTbl1 As RegAppTable
                                acRegAppTbl1 = Tr_.GetObject(mydb.RegAppTableId, OpenMode.ForRead)

                                If acRegAppTbl1.Has("ESScad_KANAL_POSTAVKE_" & Broj_kanala_1) = False Then


                                    acRegAppTbl1.UpgradeOpen()
                                    Dim acRegAppTblRec2 As New RegAppTableRecord

                                    acRegAppTblRec2.Name = "ESScad_KANAL_POSTAVKE_" & Broj_kanala_1
                                    'try to add the new RegAppTableRecord  
                                    acRegAppTbl1.Add(acRegAppTblRec2)
                                    Tr_.AddNewlyCreatedDBObject(acRegAppTblRec2, True)
                                End If

                                Dim oCircle1 As New Circle

                                '  Set a default Layer, Color, etc.
                                oCircle1.SetDatabaseDefaults(mydb)
                                oCircle1.Center = New Point3d(0, 0, 0)
                                oCircle1.Radius = 2
                                oCircle1.Visible = False
                                oCircle1.Layer = "ESS_RO"
                                CurSpace.AppendEntity(oCircle1)
                                Tr_.AddNewlyCreatedDBObject(oCircle1, True)


                                Dim rb1 As ResultBuffer
                                Dim typedValue1(3) As TypedValue
                                typedValue1.SetValue(New TypedValue(1001, "ESScad_KANAL_POSTAVKE_" & Broj_kanala_1), 0)
                                typedValue1.SetValue(New TypedValue(1000, Lejer_kanala_), 1)
                                typedValue1.SetValue(New TypedValue(1000, medjuvrijeme_predah), 2)
                                typedValue1.SetValue(New TypedValue(1000, vrijeme_predaha), 3)
                                rb1 = New ResultBuffer(typedValue1)
                                oCircle1.XData = rb1

                            End If

                            ' Status for this list entry is derived the same way: 0, then 1 on an
                            ' "ESScad_U" match, then 2 on an "ElneVo_UGASEN" match.
                            Dim Ugasen_kanal_ As Integer = 0

                            Using Tr_1 As Transaction = mydb.TransactionManager.StartTransaction


                                Dim acSSPrompt1 As PromptSelectionResult
                                Dim acTypVal1(1) As TypedValue
                                Dim Lista_KANAL_ugasen1 As ObjectIdCollection
                                Lista_KANAL_ugasen1 = New ObjectIdCollection

                                acTypVal1(0) = New TypedValue(DxfCode.Start, "Circle,")

                                acTypVal1(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" & Broj_kanala_1)
                                Dim acSelFilt1 As New SelectionFilter(acTypVal1)
                                Dim acEd1 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                acSSPrompt1 = ed.SelectAll(acSelFilt1)

                                If acSSPrompt1.Status = PromptStatus.OK Then
                                    Ugasen_kanal_ = 1

                                End If
                                Tr_1.Dispose()

                            End Using

                            Using Tr_2 As Transaction = mydb.TransactionManager.StartTransaction

                                Dim acSSPrompt2 As PromptSelectionResult
                                Dim acTypVal2(1) As TypedValue
                                Dim Lista_KANAL_ugasen2 As ObjectIdCollection
                                Lista_KANAL_ugasen2 = New ObjectIdCollection

                                acTypVal2(0) = New TypedValue(DxfCode.Start, "Circle,")

                                acTypVal2(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ElneVo_UGASEN" & Broj_kanala_1)
                                Dim acSelFilt2 As New SelectionFilter(acTypVal2)
                                Dim acEd2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                acSSPrompt2 = ed.SelectAll(acSelFilt2)

                                If acSSPrompt2.Status = PromptStatus.OK Then
                                    Ugasen_kanal_ = 2

                                End If
                                Tr_2.Dispose()
                            End Using

                            Dim index_ As Integer = Ugasen_kanal_
                            LISTA_slike_UZDUZNOG.Add(index_)
                            Dim lvi As ListViewItem

                            'Id
                            lvi = mypalleteWD.ListView1.Items.Add(Lista_kanalA(y), index_)
                            lvi.SubItems.Add(Lejer_kanala_)
                            lvi.SubItems.Add(medjuvrijeme_predah)
                        Next
                    End If

                Next obj
            End If

            ' Commit keeps any registered application names and settings circles created during
            ' the scan; the Dispose that follows only ends the committed transaction.
            Tr_.Commit()
            Tr_.Dispose()

        End Using

    End Sub


    ''' <summary>
    ''' Finds the row whose channel number matches the current profile layer. If a
    ''' "ElneVo_U&lt;n&gt;" circle exists, it sets that row's status to 1 and calls ESSULT2.
    ''' </summary>
    Public Sub ispuni_listview_kanalima_uzduzni()
        ' Same Err reset and path refresh as the full rebuild.
        Err.Number = 0

        Dim p2 As Object
        p2 = CreateObject("ESSdllv20.klasa_racunanje1")
        v19_PUTANJA = p2.ocitaj_putanju

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim mydb As Database = doc.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        Dim VELICINA_LEJERA As Integer = 10
        Dim LEJER_UZDUZNOG As String
        ' Drops the first ten characters of str_lejer_uzduzni and keeps the rest; e.g. a
        ' 12-character value yields its last 2 characters. A value shorter than ten characters
        ' gives a negative length, which Mid rejects with an exception.
        LEJER_UZDUZNOG = Microsoft.VisualBasic.Mid(str_lejer_uzduzni, 11, str_lejer_uzduzni.Length - VELICINA_LEJERA)


        ' Every row whose text equals the extracted channel number is handled, so duplicate
        ' channel rows are each updated and each triggers a lookup.
        For i = 0 To mypalleteWD.ListView1.Items.Count - 1

            ' SubItems(0) is the item's own text, the channel number set when the row was added.
            If LEJER_UZDUZNOG = mypalleteWD.ListView1.Items(i).SubItems.Item(0).Text Then

                Using Tr_ As Transaction = mydb.TransactionManager.StartTransaction
                    Dim Lista_KANAL_postavke As New ObjectIdCollection

                    Dim filList1(1) As TypedValue
                    filList1(0) = New TypedValue(DxfCode.Start, "Circle,")
                    ' Only the "ESScad_U" marker is checked here; the "ElneVo_UGASEN" marker is
                    ' not looked at, so a matching row is set to 1 even if the rebuild had given
                    ' it 2.
                    filList1(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" & LEJER_UZDUZNOG)
                    Dim filter1 As New SelectionFilter(filList1)
                    Dim ed1 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                    Dim acPSR1 As PromptSelectionResult = ed.SelectAll(filter1)


                    If acPSR1.Status = PromptStatus.OK Then
                        ' Index i addresses LISTA_slike_UZDUZNOG directly, which holds only while
                        ' the list and the ListView keep the order and count from the last
                        ' rebuild.
                        LISTA_slike_UZDUZNOG.Item(i) = 1
                        mypalleteWD.ListView1.Items(i).ImageIndex = 1

                        ' Called once per matching row, and only when the marker circle was found.
                        ess_v20_1.Class1.ESSULT2(LEJER_UZDUZNOG)

                    End If

                    ' The transaction changes nothing in the drawing, so committing it leaves the
                    ' database as it was.
                    Tr_.Commit()
                    Tr_.Dispose()
                End Using
            End If

        Next

    End Sub

    ''' <summary>
    ''' Resets every row whose channel number equals broj_s to status 0, in both the ListView image
    ''' and LISTA_slike_UZDUZNOG, and calls ESSULT4 with broj_s for each such row. Unlike the
    ''' routine above it does not search the drawing, so broj_s alone decides which rows change.
    ''' </summary>
    Public Sub ispuni_listview_kanalima_uzduzni_brisani_uzduzni(ByVal broj_s As String)
        Err.Number = 0

        ' Same path refresh as the other routines, done before the rows are touched.
        Dim p2 As Object
        p2 = CreateObject("ESSdllv20.klasa_racunanje1")
        v19_PUTANJA = p2.ocitaj_putanju

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim mydb As Database = doc.Database
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor


        For i = 0 To mypalleteWD.ListView1.Items.Count - 1

            ' Comparison is exact text equality, so "05" does not match a row whose text is "5".
            If broj_s = mypalleteWD.ListView1.Items(i).SubItems.Item(0).Text Then

                ' Relies on the same index alignment between LISTA_slike_UZDUZNOG and the
                ' ListView; ESSULT4 runs only after both have been reset.
                LISTA_slike_UZDUZNOG.Item(i) = 0
                mypalleteWD.ListView1.Items(i).ImageIndex = 0
                ess_v20_1.Class1.ESSULT4(broj_s)

            End If

        Next

    End Sub

End Module
