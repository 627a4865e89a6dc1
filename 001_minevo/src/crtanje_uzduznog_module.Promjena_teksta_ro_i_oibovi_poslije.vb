' Reads a channel list stored as extended data on circles, and updates station text inside block
' definitions. Five query functions share one pattern. Each selects every circle carrying xdata
' for the app "ESScad_KANAL" plus a channel number, reads the second xdata value as a
' semicolon-separated list, and searches it for an identifier. Depending on the function, the
' result is the identifier's index, the item one or two places after it, how many pairs follow it,
' or whether it comes first. The queries only read, open their own transaction and never commit.
' The two text functions open a block reference, walk its block definition and overwrite DBText
' entities tagged with "STAC" xdata. They commit, and they share no state with the queries.
Imports System.IO.File
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Geometry
Imports Bricscad.Windows

Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime



Imports System.Math
Imports Newtonsoft.Json
Imports System.Reflection
Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' Returns, as a string, the index of oib_m in the list of channel broj_s. With list
    ''' "-1;A;P1;B;P2;C" and oib_m "B", the match is at index 3 and "3" is returned. Index 0 is
    ''' never matched, so the default "0" can only mean that no circle or no item matched.
    ''' </summary>
    Public Function mjesto_oiba_u_kanalu(ByVal oib_m As String, ByVal broj_s As String) As String


        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database

        acCurDb = acDoc.Database
        ' Default result, kept when the selection is empty, when no item matches, or when the
        ' early exit below is taken before any match.
        mjesto_oiba_u_kanalu = "0"
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()


            Dim Selection_KANAL As Editor
            Dim Results_KANAL As PromptSelectionResult

            Dim Filter_KANAL As SelectionFilter

            Dim acSSPrompt_KANAL As PromptSelectionOptions
            Dim Circle_KANAL() As TypedValue
            Dim mjesto_kanala As ObjectIdCollection
            mjesto_kanala = New ObjectIdCollection

            ReDim Circle_KANAL(1)
            ' The entity type and the xdata app name together narrow the selection to circles
            ' whose xdata is registered under "ESScad_KANAL" joined with broj_s, e.g.
            ' "ESScad_KANAL7" for broj_s "7".
            Circle_KANAL.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            Circle_KANAL.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" + broj_s), 1)
            Filter_KANAL = New SelectionFilter(Circle_KANAL)
            Selection_KANAL = Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll searches the whole drawing without prompting the user; with no match the
            ' status is not OK and the default result is returned.
            Results_KANAL = Selection_KANAL.SelectAll(Filter_KANAL)
            If Results_KANAL.Status = PromptStatus.OK Then
                Dim SelectionSet As SelectionSet
                SelectionSet = Results_KANAL.Value
                mjesto_kanala = New ObjectIdCollection(SelectionSet.GetObjectIds())
                Dim popis_kanala As String = ""
                ' Every matching circle is searched and a later match overwrites an earlier one,
                ' so when several circles carry this channel's xdata the last one in selection
                ' order decides.
                For Each objId In mjesto_kanala
                    Dim linija_krug As Entity = acTrans.GetObject(objId, OpenMode.ForRead)
                    Dim i As Integer
                    i = 0
                    ' The first TypedValue in the returned buffer is the app name itself, which is
                    ' why the list is taken from the element at index 1.
                    Dim resBuffer As ResultBuffer = linija_krug.GetXDataForApplication("ESScad_KANAL" + broj_s)
                    Dim tip_in_out_objekta As String
                    ' Leaving here returns whatever has been assigned so far; nothing was modified
                    ' in this transaction, so it is disposed without commit.
                    If (resBuffer Is Nothing) Then
                        acTrans.Dispose()
                       
                        Exit Function

                    End If

                    ' oibovi zadnjeg objekta od 'startnog' na ovu stranu i na onu stranu
                    For Each resBufferElem As TypedValue In resBuffer
                        ' Only the second xdata value is used; any further values are read but
                        ' ignored.
                        If (i = 1) Then

                            popis_kanala = resBufferElem.Value.ToString()


                        End If


                        i = i + 1
                    Next

                    Dim stavke_kanala() As String
                    ' Splitting an empty string yields one element holding "", so the search loop
                    ' below still runs once and matches only an empty oib_m.
                    stavke_kanala = popis_kanala.Split(";")
                    ' return odmah oib-a sit ID-a kanala
                    'prva stavka je orjentacija ->    -1 je za lijevo uz kanal, 1 za desno
                    Dim o As Integer

                    For o = 0 To UBound(stavke_kanala)
                        ' Index 0 is skipped, so an identifier equal to the first item is never
                        ' reported.
                        If (Not o = 0) And (stavke_kanala(o) = oib_m) Then

                            ' The Integer index is converted implicitly to the String return type.
                            mjesto_oiba_u_kanalu = o

                        End If

                    Next

                Next

            End If

        End Using

    End Function
    ''' <summary>
    ''' Returns the item two places after oib_m_poslje, skipping the item directly after it. With
    ''' "-1;A;P1;B;P2;C" and oib_m_poslje "A" at index 1, index 3 gives "B". The result is an empty
    ''' string when nothing matches.
    ''' </summary>
    Public Function oib_objekta_poslije(ByVal oib_m_poslje As String, ByVal broj_s As String) As String


        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument


        Dim acCurDb As Database
        Dim db As Database

        acCurDb = acDoc.Database
        ' Empty string is the not-found result, unlike the other query functions.
        oib_objekta_poslije = ""
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()


            Dim Selection_KANAL As Editor
            Dim Results_KANAL As PromptSelectionResult

            Dim Filter_KANAL As SelectionFilter

            Dim acSSPrompt_KANAL As PromptSelectionOptions
            Dim Circle_KANAL() As TypedValue
            Dim mjesto_kanala As ObjectIdCollection
            mjesto_kanala = New ObjectIdCollection

            ReDim Circle_KANAL(1)
            Circle_KANAL.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            Circle_KANAL.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" + broj_s), 1)
            Filter_KANAL = New SelectionFilter(Circle_KANAL)
            Selection_KANAL = Application.DocumentManager.MdiActiveDocument.Editor
            Results_KANAL = Selection_KANAL.SelectAll(Filter_KANAL)
            If Results_KANAL.Status = PromptStatus.OK Then
                Dim SelectionSet As SelectionSet
                SelectionSet = Results_KANAL.Value
                mjesto_kanala = New ObjectIdCollection(SelectionSet.GetObjectIds())
                Dim popis_kanala As String = ""
                For Each objId In mjesto_kanala
                    Dim linija_krug As Entity = acTrans.GetObject(objId, OpenMode.ForRead)
                    Dim i As Integer
                    i = 0
                    ' Same lookup as in mjesto_oiba_u_kanalu: the list sits in the element after
                    ' the app name.
                    Dim resBuffer As ResultBuffer = linija_krug.GetXDataForApplication("ESScad_KANAL" + broj_s)
                    Dim tip_in_out_objekta As String
                    If (resBuffer Is Nothing) Then
                        acTrans.Dispose()
                        Exit Function

                    End If

                    ' oibovi zadnjeg objekta od 'startnog' na ovu stranu i na onu stranu
                    For Each resBufferElem As TypedValue In resBuffer
                        If (i = 1) Then

                            popis_kanala = resBufferElem.Value.ToString()


                        End If


                        i = i + 1
                    Next

                    Dim stavke_kanala() As String
                    ' Same split on ";" as in the other queries, with the same one-element result
                    ' for an empty list.
                    stavke_kanala = popis_kanala.Split(";")
                    ' return odmah oib-a sit ID-a kanala
                    'prva stavka je orjentacija ->    -1 je za lijevo uz kanal, 1 za desno
                    Dim o As Integer

                    For o = 0 To UBound(stavke_kanala)
                        ' Not binds tighter than And, so this is (o is not the last index) And
                        ' (item matches); a match at the last index has nothing after it and is
                        ' ignored.
                        If Not (o = UBound(stavke_kanala)) And (stavke_kanala(o) = oib_m_poslje) Then

                            ' If the identifier occurs more than once, the last occurrence in the
                            ' last circle decides.
                            oib_objekta_poslije = stavke_kanala(o + 2)

                        End If

                    Next

                Next

            End If

        End Using

    End Function
    ''' <summary>
    ''' Returns the item directly after oib_m_poslje in the channel list. With "-1;A;P1;B;P2;C" and
    ''' oib_m_poslje "A" at index 1, the result is "P1"; a match on "C" at the last index is
    ''' ignored.
    ''' </summary>
    Public Function oib_cijevi_poslije(ByVal oib_m_poslje As String, ByVal broj_s As String) As String


        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument


        Dim acCurDb As Database

        acCurDb = acDoc.Database
        ' Not-found result; callers compare against this exact string rather than an empty one.
        oib_cijevi_poslije = "0ESScad0"
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()


            Dim Selection_KANAL As Editor
            Dim Results_KANAL As PromptSelectionResult

            Dim Filter_KANAL As SelectionFilter

            Dim acSSPrompt_KANAL As PromptSelectionOptions
            Dim Circle_KANAL() As TypedValue
            Dim mjesto_kanala As ObjectIdCollection
            mjesto_kanala = New ObjectIdCollection

            ReDim Circle_KANAL(1)
            Circle_KANAL.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            Circle_KANAL.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" + broj_s), 1)
            Filter_KANAL = New SelectionFilter(Circle_KANAL)
            Selection_KANAL = Application.DocumentManager.MdiActiveDocument.Editor
            Results_KANAL = Selection_KANAL.SelectAll(Filter_KANAL)
            If Results_KANAL.Status = PromptStatus.OK Then
                Dim SelectionSet As SelectionSet
                SelectionSet = Results_KANAL.Value
                mjesto_kanala = New ObjectIdCollection(SelectionSet.GetObjectIds())
                Dim popis_kanala As String = ""
                For Each objId In mjesto_kanala
                    Dim linija_krug As Entity = acTrans.GetObject(objId, OpenMode.ForRead)
                    Dim i As Integer
                    i = 0
                    Dim resBuffer As ResultBuffer = linija_krug.GetXDataForApplication("ESScad_KANAL" + broj_s)
                    Dim tip_in_out_objekta As String
                    ' As in the other queries, exiting here returns the value assigned so far,
                    ' which is the default unless an earlier circle matched.
                    If (resBuffer Is Nothing) Then
                        acTrans.Dispose()
                        Exit Function

                    End If

                    ' oibovi zadnjeg objekta od 'startnog' na ovu stranu i na onu stranu
                    For Each resBufferElem As TypedValue In resBuffer
                        If (i = 1) Then

                            popis_kanala = resBufferElem.Value.ToString()


                        End If


                        i = i + 1
                    Next

                    Dim stavke_kanala() As String
                    stavke_kanala = popis_kanala.Split(";")
                    ' return odmah oib-a sit ID-a kanala
                    'prva stavka je orjentacija ->    -1 je za lijevo uz kanal, 1 za desno
                    Dim o As Integer

                    For o = 0 To UBound(stavke_kanala)
                        ' Same precedence as in oib_objekta_poslije: the last index is excluded
                        ' before the comparison is applied.
                        If Not (o = UBound(stavke_kanala)) And (stavke_kanala(o) = oib_m_poslje) Then

                            ' Takes the neighbour one place on, where oib_objekta_poslije takes
                            ' the one two places on.
                            oib_cijevi_poslije = stavke_kanala(o + 1)

                        End If

                    Next

                Next

            End If

        End Using

    End Function

    ''' <summary>
    ''' Counts how many item pairs follow oib_m_prije in the list, as CInt((last index - o) / 2).
    ''' With "-1;A;P1;B;P2;C" (last index 5): "A" at 1 gives 4 / 2 = 2, "B" at 3 gives 1, and "P2"
    ''' at 4 gives 0.5. CInt rounds half to even, so 0.5 becomes 0 and 1.5 becomes 2. The default 0
    ''' is returned when nothing matches.
    ''' </summary>
    Public Function broj_okna_u_kanalu_poslje_ovog_okna(ByVal oib_m_prije As String, ByVal broj_s As String) As Integer


        Dim acCurDb As Database
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument

        acCurDb = acDoc.Database
        ' 0 doubles as the not-found result, so a missing identifier and one with nothing after it
        ' look the same.
        broj_okna_u_kanalu_poslje_ovog_okna = 0
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()


            Dim Selection_KANAL As Editor
            Dim Results_KANAL As PromptSelectionResult

            Dim Filter_KANAL As SelectionFilter

            Dim acSSPrompt_KANAL As PromptSelectionOptions
            Dim Circle_KANAL() As TypedValue
            Dim mjesto_kanala As ObjectIdCollection
            mjesto_kanala = New ObjectIdCollection

            ReDim Circle_KANAL(1)
            Circle_KANAL.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            Circle_KANAL.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" + broj_s), 1)
            Filter_KANAL = New SelectionFilter(Circle_KANAL)
            Selection_KANAL = Application.DocumentManager.MdiActiveDocument.Editor
            Results_KANAL = Selection_KANAL.SelectAll(Filter_KANAL)
            If Results_KANAL.Status = PromptStatus.OK Then
                Dim SelectionSet As SelectionSet
                SelectionSet = Results_KANAL.Value
                mjesto_kanala = New ObjectIdCollection(SelectionSet.GetObjectIds())
                Dim popis_kanala As String = ""
                For Each objId In mjesto_kanala
                    Dim linija_krug As Entity = acTrans.GetObject(objId, OpenMode.ForRead)
                    Dim i As Integer
                    i = 0
                    Dim resBuffer As ResultBuffer = linija_krug.GetXDataForApplication("ESScad_KANAL" + broj_s)
                    Dim tip_in_out_objekta As String
                    If (resBuffer Is Nothing) Then
                        acTrans.Dispose()
                        Exit Function

                    End If

                    ' oibovi zadnjeg objekta od 'startnog' na ovu stranu i na onu stranu
                    For Each resBufferElem As TypedValue In resBuffer
                        If (i = 1) Then

                            popis_kanala = resBufferElem.Value.ToString()


                        End If


                        i = i + 1
                    Next

                    Dim stavke_kanala() As String
                    stavke_kanala = popis_kanala.Split(";")
                    ' return odmah oib-a sit ID-a kanala
                    'prva stavka je orjentacija ->    -1 je za lijevo uz kanal, 1 za desno
                    Dim o As Integer

                    For o = 0 To UBound(stavke_kanala)
                        ' No index is excluded here, so an identifier equal to the first item also
                        ' matches and counts from index 0.
                        If (stavke_kanala(o) = oib_m_prije) Then

                            ' The / operator yields a Double, which CInt rounds with banker's
                            ' rounding before the Integer is stored.
                            broj_okna_u_kanalu_poslje_ovog_okna = CInt((UBound(stavke_kanala) - o) / 2)

                        End If

                    Next

                Next

            End If

        End Using

    End Function

    ''' <summary>
    ''' Returns 0 when oib_m_poslije is the first item (index 0) of the channel list and 1 in every
    ''' other case, including when no circle is selected.
    ''' </summary>
    Public Function broj_okna_u_kanalu_prije_ovog_okna(ByVal oib_m_poslije As String, ByVal broj_s As String) As Integer


        Dim acCurDb As Database
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument

        acCurDb = acDoc.Database
        ' 1 is the default, so only a confirmed first-position match lowers the result to 0.
        broj_okna_u_kanalu_prije_ovog_okna = 1
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()


            Dim Selection_KANAL As Editor
            Dim Results_KANAL As PromptSelectionResult

            Dim Filter_KANAL As SelectionFilter

            Dim acSSPrompt_KANAL As PromptSelectionOptions
            Dim Circle_KANAL() As TypedValue
            Dim mjesto_kanala As ObjectIdCollection
            mjesto_kanala = New ObjectIdCollection

            ReDim Circle_KANAL(1)
            Circle_KANAL.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            Circle_KANAL.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" + broj_s), 1)
            Filter_KANAL = New SelectionFilter(Circle_KANAL)
            Selection_KANAL = Application.DocumentManager.MdiActiveDocument.Editor
            Results_KANAL = Selection_KANAL.SelectAll(Filter_KANAL)
            If Results_KANAL.Status = PromptStatus.OK Then
                Dim SelectionSet As SelectionSet
                SelectionSet = Results_KANAL.Value
                mjesto_kanala = New ObjectIdCollection(SelectionSet.GetObjectIds())
                Dim popis_kanala As String = ""
                For Each objId In mjesto_kanala
                    Dim linija_krug As Entity = acTrans.GetObject(objId, OpenMode.ForRead)
                    Dim i As Integer
                    i = 0
                    Dim resBuffer As ResultBuffer = linija_krug.GetXDataForApplication("ESScad_KANAL" + broj_s)
                    Dim tip_in_out_objekta As String
                    If (resBuffer Is Nothing) Then
                        acTrans.Dispose()
                        Exit Function

                    End If

                    ' oibovi zadnjeg objekta od 'startnog' na ovu stranu i na onu stranu
                    For Each resBufferElem As TypedValue In resBuffer
                        If (i = 1) Then

                            popis_kanala = resBufferElem.Value.ToString()


                        End If


                        i = i + 1
                    Next

                    Dim stavke_kanala() As String
                    stavke_kanala = popis_kanala.Split(";")
                    ' return odmah oib-a sit ID-a kanala
                    'prva stavka je orjentacija ->    -1 je za lijevo uz kanal, 1 za desno
                    Dim o As Integer

                    For o = 0 To UBound(stavke_kanala)
                        ' The loop visits every index, but only o = 0 can change the result; a
                        ' match elsewhere leaves it at 1.
                        If (stavke_kanala(o) = oib_m_poslije) And (o = 0) Then

                            broj_okna_u_kanalu_prije_ovog_okna = 0

                        End If

                    Next

                Next

            End If

        End Using

    End Function

    ''' <summary>
    ''' Finds block references named "ESSOroT_" &amp; oib_m &amp; sit_id_m that carry "ESScad"
    ''' xdata. It rewrites every DBText inside the first one's block definition that has "STAC"
    ''' xdata to stacionaza_m. Returns True once that reference is processed, and False when nothing
    ''' is selected or no selected entity is a block reference. With no As clause the result is an
    ''' Object holding the Boolean.
    ''' </summary>
    Public Function promjena_TEKST_RO(ByVal lajer_m As String, ByVal oib_m As String, ByVal sit_id_m As String, ByVal stacionaza_m As String)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database

        acCurDb = acDoc.Database
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()


            Dim Selection_CIJEVI As Editor
            Dim Filter_CIJEVI As SelectionFilter
            Dim Results_CIJEVI As PromptSelectionResult

            Dim Circle_CIJEVI() As TypedValue
            Dim kanali_linije_id_collection_s As ObjectIdCollection
            kanali_linije_id_collection_s = New ObjectIdCollection


            ReDim Circle_CIJEVI(1)

            Circle_CIJEVI.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
            ' Block name built by plain concatenation, e.g. oib_m "12" and sit_id_m "A" give
            ' "ESSOroT_12A".
            Circle_CIJEVI.SetValue(New TypedValue(DxfCode.BlockName, "ESSOroT_" & oib_m & sit_id_m), 1)
            Filter_CIJEVI = New SelectionFilter(Circle_CIJEVI)
            Selection_CIJEVI = Application.DocumentManager.MdiActiveDocument.Editor
            Results_CIJEVI = Selection_CIJEVI.SelectAll(Filter_CIJEVI)
            If Results_CIJEVI.Status = PromptStatus.OK Then
                Dim SelectionSet As SelectionSet
                SelectionSet = Results_CIJEVI.Value
                kanali_linije_id_collection_s = New ObjectIdCollection(SelectionSet.GetObjectIds())

                For Each id_cijevi In kanali_linije_id_collection_s

                    ' Opened for write so that RecordGraphicsModified can be called on the
                    ' reference after its definition changes.
                    Dim CircleEntity As Entity = acTrans.GetObject(id_cijevi, OpenMode.ForWrite)
                    ' Entities that are not block references are skipped and the loop moves on to
                    ' the next selected id.
                    If TypeOf CircleEntity Is BlockReference Then


                        Dim acBlkRef As BlockReference
                        acBlkRef = CircleEntity


                        Dim acBlkTblRec As BlockTableRecord
                        ' The text is changed in the shared block definition, so every reference
                        ' to this definition shows the new station, not only the one selected.
                        acBlkTblRec = acTrans.GetObject(acBlkRef.BlockTableRecord,
                                                                OpenMode.ForWrite)


                        ' Every entity of the definition is opened for write, even those that end
                        ' up unchanged.
                        For Each id_unutar_circle As ObjectId In acBlkTblRec
                            Dim ent As Entity = acTrans.GetObject(id_unutar_circle, OpenMode.ForWrite)

                            Dim acRegAppTbl As RegAppTable
                            ' The regapp table is fetched on each pass; once "STAC" has been
                            ' added, Has returns True and the add branch is skipped for the
                            ' remaining entities.
                            acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                            If acRegAppTbl.Has("STAC") = False Then
                                acRegAppTbl.UpgradeOpen()
                                Dim acRegAppTblRec As RegAppTableRecord
                                acRegAppTblRec = New RegAppTableRecord
                                acRegAppTblRec.Name = "STAC"
                                acRegAppTbl.Add(acRegAppTblRec)
                                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                            End If

                            Dim resBuffer As ResultBuffer

                            ' Only entities carrying "STAC" xdata are candidates for the new text;
                            ' all others are left as they are.
                            resBuffer = ent.GetXDataForApplication("STAC")
                            If resBuffer Is Nothing Then


                            Else
                                If TypeOf ent Is DBText Then
                                    Dim acTextEnt As DBText
                                    acTextEnt = ent
                                    ' The whole text string is replaced by stacionaza_m; nothing
                                    ' of the old value is kept.
                                    acTextEnt.TextString = stacionaza_m
                                End If
                            End If
                            ' Flags the reference's graphics as modified so the display picks up
                            ' the edited definition; it runs once per entity in the definition.
                            acBlkRef.RecordGraphicsModified(True)
                        Next

                        ' Committing and returning inside the loop means only the first block
                        ' reference in the selection is processed.
                        acTrans.Commit()
                        acTrans.Dispose()
                        Return True
                    Else
                    End If

                Next


            End If
            ' Reached only when no block reference was processed; the commit then carries no text
            ' changes.
            acTrans.Commit()
            acTrans.Dispose()

        End Using
        ' False tells the caller that no matching block reference was found.
        Return False
    End Function

    ''' <summary>
    ''' Applies the same STAC text rewrite as promjena_TEKST_RO to one block reference given by
    ''' OBJECT_ID, without any selection. It returns False on every path, so the result does not
    ''' show whether any text was changed.
    ''' </summary>
    Public Function promjena_TEKST_RO_OBJECT_ID(ByVal lajer_m As String, ByVal oib_m As String, ByVal sit_id_m As String, ByVal stacionaza_m As String, ByVal OBJECT_ID As ObjectId)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database

        acCurDb = acDoc.Database

        ' A null id skips all work, and no transaction is started.
        If Not OBJECT_ID = ObjectId.Null Then
            ' Start a transaction with the Transaction Manager


            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

                Dim CircleEntity As Entity = acTrans.GetObject(OBJECT_ID, OpenMode.ForWrite)

                ' A non-block entity falls through to the commit with nothing changed.
                If TypeOf CircleEntity Is BlockReference Then


                    Dim acBlkRef As BlockReference
                    acBlkRef = CircleEntity


                    Dim acBlkTblRec As BlockTableRecord
                    ' As in promjena_TEKST_RO, editing the definition affects every reference that
                    ' uses it.
                    acBlkTblRec = acTrans.GetObject(acBlkRef.BlockTableRecord,
                                                            OpenMode.ForWrite)


                    For Each id_unutar_circle As ObjectId In acBlkTblRec
                        Dim ent As Entity = acTrans.GetObject(id_unutar_circle, OpenMode.ForWrite)

                        Dim acRegAppTbl As RegAppTable
                        acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                        ' Registers "STAC" the first time it is missing; later passes find it and
                        ' skip the add.
                        If acRegAppTbl.Has("STAC") = False Then
                            acRegAppTbl.UpgradeOpen()
                            Dim acRegAppTblRec As RegAppTableRecord
                            acRegAppTblRec = New RegAppTableRecord
                            acRegAppTblRec.Name = "STAC"
                            acRegAppTbl.Add(acRegAppTblRec)
                            acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                        End If

                        Dim resBuffer As ResultBuffer

                        ' Entities without "STAC" xdata are left untouched.
                        resBuffer = ent.GetXDataForApplication("STAC")
                        If resBuffer Is Nothing Then


                        Else
                            If TypeOf ent Is DBText Then
                                Dim acTextEnt As DBText
                                acTextEnt = ent
                                ' Replaces the whole string with the new station text.
                                acTextEnt.TextString = stacionaza_m
                            End If
                        End If
                        ' Refreshes the reference's display after each definition entity is
                        ' visited.
                        acBlkRef.RecordGraphicsModified(True)
                    Next
                Else
                End If
                ' The commit runs whether or not the entity was a block reference, so any STAC
                ' registration and text edits are saved.
                acTrans.Commit()
                acTrans.Dispose()

            End Using

        End If
        ' False is returned even after a successful edit.
        Return False
    End Function
End Module
