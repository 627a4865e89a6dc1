' Rewrites TEXT labels in the active drawing with the vertical distance between a block's
' insertion point and a Y coordinate supplied by the caller. It also looks up the entry that
' follows a given identifier in a semicolon-separated list stored on circles. Blocks and texts are
' tied together only through XData: the application name is built from a layer name plus "_P", a
' second application name carries the oib value, and a tag stored in each text's XData chooses
' which function may change it. Each function locks the active document and runs its own
' transaction. The first two functions keep their edits only when they reach Commit at the end, so
' any early Return discards every change made in that call.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Array
Imports Autodesk.AutoCAD.Colors
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports Autodesk.AutoCAD.Internal.Utils
Imports System.Exception
Imports System.Security
Imports Microsoft.VisualBasic.FileIO
Imports System.Globalization.CultureInfo


Imports System.Runtime.InteropServices.Marshal



Partial Module Module1_h

    ''' <summary>
    ''' Finds each ESSO_KT block reference selected by the filter below. For each one it rewrites
    ''' the TEXT entities tied to the block's layer and oib_r whose XData tag is "TDIL", setting
    ''' them to the block's insertion Y minus Y_KOORDINATA_DUB_ISKOPA. It returns 0 both after
    ''' committing and after an early abort, so the caller cannot tell the two apart from the
    ''' result.
    ''' </summary>
    Public Function PROMJENA_DUB_ISKOPA_L(ByVal oib_r As String, ByVal lejer_r As String, ByVal Y_KOORDINATA_DUB_ISKOPA As Double)

        Dim broj_uvleka As String = "0"
        ' These hold one text's XData fields as strings. They are declared outside the loops, so a
        ' text whose XData has fewer entries keeps the previous text's values in the fields it
        ' does not fill.
        Dim point_x As String = "0"
        Dim point_y As String = "0"
        Dim point_z As String = "0"
        Dim koord_x_od_bloka As String = "0"
        Dim koord_y_od_bloka As String = "0"
        Dim koord_z_od_bloka As String = "0"

        'Petlja u kojoj prolazimo kroz sve objekte (blokove) na crtežu

        ' Get the current document and database

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' The database and the later SelectAll calls both come from MdiActiveDocument, so the
        ' function acts only on the drawing that is active when it is called.
        Dim acCurDb As Database = acDoc.Database

        ' Start a transaction

        Using acDocLock As DocumentLock = acDoc.LockDocument()

            ' Every text change below happens inside this one transaction. Only the Commit at the
            ' end keeps the changes, so an early Return rolls back texts already rewritten for
            ' earlier blocks.
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()


                ' Request for objects to be selected in the drawing area

                Dim selectedObjectIds As New ObjectIdCollection
                ' Three filter conditions: the block name and two XData application names.
                Dim acTypValue(2) As TypedValue
                acTypValue.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                ' The application name is the layer argument plus "_P"; for example, lejer_r "L1"
                ' gives "L1_P".
                acTypValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, lejer_r & "_P"), 1)
                acTypValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

                Dim selFilter As SelectionFilter
                selFilter = New SelectionFilter(acTypValue)

                Dim acSSPrompt As PromptSelectionResult
                ' SelectAll searches the whole drawing without prompting. If nothing matches, the
                ' status is not OK, an empty transaction is committed and 0 is returned.
                acSSPrompt = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(selFilter)


                ' If the prompt status is OK, objects were selected

                If acSSPrompt.Status = PromptStatus.OK Then

                    Dim SelectionSet As SelectionSet
                    SelectionSet = acSSPrompt.Value

                    Dim objectIds As ObjectIdCollection

                    objectIds = New ObjectIdCollection(SelectionSet.GetObjectIds())


                    For Each objectId As Object In objectIds

                        Dim ent As Entity = CType(acTrans.GetObject(CType(objectId, ObjectId), OpenMode.ForWrite), Entity)

                        ' The implicit conversion relies on the filter returning only block
                        ' references. The block's Layer and Position are used below.
                        Dim blockRef As BlockReference = ent


                        Dim count As Integer = 0

                        ' get an XData container and attempt to read data
                        Dim acResultBuf As ResultBuffer = ent.GetXDataForApplication(blockRef.Layer & "_P")
                        ' The XData is read under the block's own layer name, not lejer_r. A block
                        ' lacking it aborts the whole call and discards every edit made to texts
                        ' for earlier blocks.
                        If (acResultBuf Is Nothing) Then
                            acTrans.Dispose()
                            'this following return (and all Return statements) will not comit the transaction.
                            Return 0
                        End If


                        Dim objectId2 As Object
                        Dim objectIds2 As New ObjectIdCollection

                        Dim acTypValue2(2) As TypedValue
                        ' Selects TEXT entities with XData for the block's layer and oib_r. This
                        ' search runs again for each block, so blocks on the same layer revisit
                        ' the same texts, and the last block processed sets their final value.
                        acTypValue2.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                        acTypValue2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, blockRef.Layer & "_P"), 1)
                        acTypValue2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

                        Dim selfilter2 As SelectionFilter
                        selfilter2 = New SelectionFilter(acTypValue2)


                        Dim acSSPrompt2 As PromptSelectionResult
                        acSSPrompt2 = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(selfilter2)
                        If acSSPrompt2.Status = PromptStatus.OK Then

                            Dim SelectionSet2 As SelectionSet
                            SelectionSet2 = acSSPrompt2.Value
                            objectIds2 = New ObjectIdCollection(SelectionSet2.GetObjectIds())


                            For Each objectId2 In objectIds2

                                ' Opened for write because TextString may be replaced below.
                                Dim ent2 As Entity = CType(acTrans.GetObject(CType(objectId2, ObjectId), OpenMode.ForWrite), Entity)

                                Dim DBText As DBText = ent2


                                Dim count2 As Integer = 0

                                ' get an XData container and attempt to read data

                                Dim acResultBuf2 As ResultBuffer = ent2.GetXDataForApplication(blockRef.Layer & "_P")
                                ' A single selected text without this XData also aborts the call
                                ' and discards all edits made so far.
                                If (acResultBuf2 Is Nothing) Then
                                    acTrans.Dispose()
                                    'this following return (and all Return statements) will not comit the transaction.
                                    Return 0
                                End If

                                ' Entries are taken by position. Index 0 is skipped, 1 to 3 go to
                                ' point_x, point_y and point_z, and 4 to 6 go to the koord fields.
                                ' Only point_x (the identifier) and point_y (the tag) are tested
                                ' below.
                                For Each TypeValue2 As TypedValue In acResultBuf2

                                    If count2 = 1 Then
                                        point_x = TypeValue2.Value.ToString
                                    End If
                                    If count2 = 2 Then
                                        point_y = TypeValue2.Value.ToString
                                    End If
                                    If count2 = 3 Then
                                        point_z = TypeValue2.Value.ToString
                                    End If

                                    If count2 = 4 Then
                                        koord_x_od_bloka = TypeValue2.Value.ToString
                                    End If


                                    If count2 = 5 Then
                                        koord_y_od_bloka = TypeValue2.Value.ToString
                                    End If

                                    If count2 = 6 Then
                                        koord_z_od_bloka = TypeValue2.Value.ToString
                                    End If

                                    count2 = count2 + 1

                                Next


                                ' 0.6 is formatted with the current culture, so the second
                                ' character of its string is the culture's decimal separator:
                                ' "0.6" gives "." and "0,6" gives ",".
                                Dim ZAREZ As Double = 0.6

                                'ovaj dio osiguratva radi u svakoj konfiguraciji (tacka ili zarez je separator)
                                If Mid(ZAREZ.ToString, 2, 1) = "." Then
                                    point_x = point_x.Replace(",", ".")
                                    point_y = point_y.Replace(",", ".")
                                    point_z = point_z.Replace(",", ".")


                                    koord_x_od_bloka = koord_x_od_bloka.Replace(",", ".")
                                    koord_y_od_bloka = koord_y_od_bloka.Replace(",", ".")
                                    koord_z_od_bloka = koord_z_od_bloka.Replace(",", ".")
                                End If
                                If Mid(ZAREZ.ToString, 2, 1) = "," Then
                                    point_x = point_x.Replace(".", ",")
                                    point_y = point_y.Replace(".", ",")
                                    point_z = point_z.Replace(".", ",")

                                    koord_x_od_bloka = koord_x_od_bloka.Replace(".", ",")
                                    koord_y_od_bloka = koord_y_od_bloka.Replace(".", ",")
                                    koord_z_od_bloka = koord_z_od_bloka.Replace(".", ",")


                                End If

                                ' Only texts whose tag is exactly "TDIL" and whose stored
                                ' identifier equals oib_r are rewritten. Other texts selected for
                                ' the same layer and oib_r are left as they are.
                                If point_y = "TDIL" And oib_r = point_x Then

                                    ' The Double difference is turned into a string on assignment.
                                    ' For example, Position.Y 105.237 with Y_KOORDINATA_DUB_ISKOPA
                                    ' 100 gives 5.237 here.
                                    DBText.TextString = blockRef.Position.Y - Y_KOORDINATA_DUB_ISKOPA

                                    ' The string is converted back to Double and formatted to two
                                    ' decimals, so 5.237 becomes "5.24", or "5,24" under a comma
                                    ' culture.
                                    DBText.TextString = Format(CType(DBText.TextString, Double), "0.00")

                                End If

                            Next

                        End If
                    Next

                End If

                ' Reached only when no early Return occurred. It keeps every rewritten text at
                ' once.
                acTrans.Commit()
                acTrans.Dispose()
            End Using
        End Using
        Return 0
    End Function
    ''' <summary>
    ''' Performs the same search and rewrite as PROMJENA_DUB_ISKOPA_L, except that only texts tagged
    ''' "TDID" are changed, so for the same block and oib_r the two functions touch different texts.
    ''' The same rules hold: missing XData on any selected block or text aborts without committing,
    ''' and 0 is returned on every path.
    ''' </summary>
    Public Function PROMJENA_DUB_ISKOPA_D(ByVal oib_r As String, ByVal lejer_r As String, ByVal Y_KOORDINATA_DUB_ISKOPA As Double)

        Dim broj_uvleka As String = "0"
        Dim point_x As String = "0"
        Dim point_y As String = "0"
        Dim point_z As String = "0"
        Dim koord_x_od_bloka As String = "0"
        Dim koord_y_od_bloka As String = "0"
        Dim koord_z_od_bloka As String = "0"

        'Petlja u kojoj prolazimo kroz sve objekte (blokove) na crtežu

        ' Get the current document and database

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' Like the other function, this works only on the drawing active at call time.
        Dim acCurDb As Database = acDoc.Database

        ' Start a transaction

        Using acDocLock As DocumentLock = acDoc.LockDocument()

            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()


                ' Request for objects to be selected in the drawing area

                Dim selectedObjectIds As New ObjectIdCollection
                Dim acTypValue(2) As TypedValue
                acTypValue.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                ' The application name is lejer_r plus "_P", matched together with oib_r.
                acTypValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, lejer_r & "_P"), 1)
                acTypValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

                Dim selFilter As SelectionFilter
                selFilter = New SelectionFilter(acTypValue)

                Dim acSSPrompt As PromptSelectionResult
                acSSPrompt = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(selFilter)


                ' If the prompt status is OK, objects were selected

                If acSSPrompt.Status = PromptStatus.OK Then

                    Dim SelectionSet As SelectionSet
                    SelectionSet = acSSPrompt.Value

                    Dim objectIds As ObjectIdCollection

                    objectIds = New ObjectIdCollection(SelectionSet.GetObjectIds())


                    For Each objectId As Object In objectIds

                        Dim ent As Entity = CType(acTrans.GetObject(CType(objectId, ObjectId), OpenMode.ForWrite), Entity)

                        Dim blockRef As BlockReference = ent


                        Dim count As Integer = 0

                        ' get an XData container and attempt to read data
                        Dim acResultBuf As ResultBuffer = ent.GetXDataForApplication(blockRef.Layer & "_P")
                        ' Reading under the block's layer name means a block selected through
                        ' lejer_r but lying on another layer may lack this XData and abort the
                        ' call.
                        If (acResultBuf Is Nothing) Then
                            acTrans.Dispose()
                            'this following return (and all Return statements) will not comit the transaction.
                            Return 0
                        End If


                        Dim objectId2 As Object
                        Dim objectIds2 As New ObjectIdCollection

                        Dim acTypValue2(2) As TypedValue
                        ' As in PROMJENA_DUB_ISKOPA_L, this runs once per block, so the last block
                        ' on a layer decides the texts' value.
                        acTypValue2.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                        acTypValue2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, blockRef.Layer & "_P"), 1)
                        acTypValue2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

                        Dim selfilter2 As SelectionFilter
                        selfilter2 = New SelectionFilter(acTypValue2)


                        Dim acSSPrompt2 As PromptSelectionResult
                        acSSPrompt2 = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(selfilter2)
                        If acSSPrompt2.Status = PromptStatus.OK Then

                            Dim SelectionSet2 As SelectionSet
                            SelectionSet2 = acSSPrompt2.Value
                            objectIds2 = New ObjectIdCollection(SelectionSet2.GetObjectIds())


                            For Each objectId2 In objectIds2

                                Dim ent2 As Entity = CType(acTrans.GetObject(CType(objectId2, ObjectId), OpenMode.ForWrite), Entity)

                                Dim DBText As DBText = ent2


                                Dim count2 As Integer = 0

                                ' get an XData container and attempt to read data

                                Dim acResultBuf2 As ResultBuffer = ent2.GetXDataForApplication(blockRef.Layer & "_P")
                                If (acResultBuf2 Is Nothing) Then
                                    acTrans.Dispose()
                                    'this following return (and all Return statements) will not comit the transaction.
                                    Return 0
                                End If

                                ' Same positional layout: 1 to 3 are the identifier, the tag and a
                                ' third field, and 4 to 6 are the koord fields.
                                For Each TypeValue2 As TypedValue In acResultBuf2

                                    If count2 = 1 Then
                                        point_x = TypeValue2.Value.ToString
                                    End If
                                    If count2 = 2 Then
                                        point_y = TypeValue2.Value.ToString
                                    End If
                                    If count2 = 3 Then
                                        point_z = TypeValue2.Value.ToString
                                    End If

                                    If count2 = 4 Then
                                        koord_x_od_bloka = TypeValue2.Value.ToString
                                    End If


                                    If count2 = 5 Then
                                        koord_y_od_bloka = TypeValue2.Value.ToString
                                    End If

                                    If count2 = 6 Then
                                        koord_z_od_bloka = TypeValue2.Value.ToString
                                    End If

                                    count2 = count2 + 1

                                Next


                                ' The second character of the formatted 0.6 gives the culture's
                                ' decimal separator.
                                Dim ZAREZ As Double = 0.6

                                'ovaj dio osiguratva radi u svakoj konfiguraciji (tacka ili zarez je separator)
                                If Mid(ZAREZ.ToString, 2, 1) = "." Then
                                    point_x = point_x.Replace(",", ".")
                                    point_y = point_y.Replace(",", ".")
                                    point_z = point_z.Replace(",", ".")


                                    koord_x_od_bloka = koord_x_od_bloka.Replace(",", ".")
                                    koord_y_od_bloka = koord_y_od_bloka.Replace(",", ".")
                                    koord_z_od_bloka = koord_z_od_bloka.Replace(",", ".")
                                End If
                                If Mid(ZAREZ.ToString, 2, 1) = "," Then
                                    point_x = point_x.Replace(".", ",")
                                    point_y = point_y.Replace(".", ",")
                                    point_z = point_z.Replace(".", ",")

                                    koord_x_od_bloka = koord_x_od_bloka.Replace(".", ",")
                                    koord_y_od_bloka = koord_y_od_bloka.Replace(".", ",")
                                    koord_z_od_bloka = koord_z_od_bloka.Replace(".", ",")


                                End If

                                ' This tag is the only difference from PROMJENA_DUB_ISKOPA_L.
                                If point_y = "TDID" And oib_r = point_x Then

                                    DBText.TextString = blockRef.Position.Y - Y_KOORDINATA_DUB_ISKOPA

                                    ' The two-decimal rounding follows the current culture, as in
                                    ' the other function.
                                    DBText.TextString = Format(CType(DBText.TextString, Double), "0.00")

                                End If

                            Next

                        End If
                    Next

                End If

                ' Commits only when every selected block and text had the expected XData.
                acTrans.Commit()
                acTrans.Dispose()
            End Using
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Searches circles carrying XData for "ESScad_KANAL" &amp; broj_s and reads the second XData
    ''' entry of each as a semicolon-separated list. It returns the entry that follows oib_m_poslje
    ''' in that list. Objects are opened for read only. It returns "0ESScad0" when no circle
    ''' matches, or when the identifier is absent or sits last in every list.
    ''' </summary>
    Public Function oib_cijevi_poslije(ByVal oib_m_poslje As String, ByVal broj_s As String) As String
        Dim broj_uvleka As String


        'Petlja u kojoj prolazimo kroz sve objekte (blokove) piping na crtežu


        ' Get the current document and database

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        'default vrijednost

        broj_uvleka = "0ESScad0"

        ' Start a transaction

        Using acDocLock As DocumentLock = acDoc.LockDocument()

            ' The transaction is never committed here. Nothing is meant to be written.
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()


                ' Request for objects to be selected in the drawing area

                Dim selectedObjectIds As New ObjectIdCollection
                Dim acTypValue(1) As TypedValue
                ' Only CIRCLE entities are considered; the trailing comma leaves the type list
                ' with one name.
                acTypValue.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                ' The application name includes broj_s. For example, broj_s "3" selects circles
                ' carrying XData for "ESScad_KANAL3".
                acTypValue.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & broj_s), 1)

                Dim selFilter As SelectionFilter
                selFilter = New SelectionFilter(acTypValue)

                Dim acSSPrompt As PromptSelectionResult
                acSSPrompt = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(selFilter)


                ' If the prompt status is OK, objects were selected

                If acSSPrompt.Status = PromptStatus.OK Then

                    Dim SelectionSet As SelectionSet
                    SelectionSet = acSSPrompt.Value

                    Dim objectIds As ObjectIdCollection

                    objectIds = New ObjectIdCollection(SelectionSet.GetObjectIds())

                    ' Declared outside the loop, so a circle whose XData has no second entry
                    ' reuses the previous circle's list.
                    Dim zapis As String = ""

                    For Each objectId As Object In objectIds

                        ' Read-only access is enough because nothing is changed.
                        Dim ent As Entity = CType(acTrans.GetObject(CType(objectId, ObjectId), OpenMode.ForRead), Entity)

                        Dim count As Integer = 0

                        ' get an XData container and attempt to read data
                        Dim acResultBuf As ResultBuffer = ent.GetXDataForApplication("ESScad_KANAL" & broj_s)
                        ' A selected circle without this XData ends the search early. It returns
                        ' whatever broj_uvleka holds at that point, which may be a value found on
                        ' an earlier circle or the default marker.
                        If (acResultBuf Is Nothing) Then
                            acTrans.Dispose()
                            'this following return (and all Return statements) will not comit the transaction.
                            Return broj_uvleka

                        End If
                        ' Only index 1 is kept. Index 0 and any later entries are ignored.
                        For Each TypeValue As TypedValue In acResultBuf


                            If count = 1 Then
                                zapis = TypeValue.Value.ToString
                            End If

                            count = count + 1
                        Next

                        ' For example, zapis "A;B;C" splits into A, B and C, and oib_m_poslje "B"
                        ' yields "C". An empty zapis splits into one empty element.
                        Dim pojedini_oibi As String() = zapis.Split(";"c)

                        For i As Integer = 0 To UBound(pojedini_oibi)

                            ' The i <> UBound check stops an identifier in the last position from
                            ' reading past the array. i + 1 is only evaluated in the Then branch,
                            ' so the non-short-circuit And cannot cause that read. A later match,
                            ' in the same list or on a later circle, overwrites an earlier one.
                            If i <> UBound(pojedini_oibi) And pojedini_oibi(i) = oib_m_poslje Then broj_uvleka = pojedini_oibi(i + 1)

                        Next i


                    Next

                End If
            End Using
        End Using
        ' Returns the last match found across all circles, or the default marker when there was
        ' none.
        Return broj_uvleka
    End Function


End Module
