' Finds drawing entities through selection filters and reads or edits them inside one transaction
' per call, always in the active document. One function looks up a circle by the application name
' of its extended data and returns the first stored value after that name as text. The other three
' methods select 3DFACE entities on the layers CP_POSTOJECI_TEREN and CP_UREDENI_TEREN, then hide
' the visible ones, show the hidden ones, or erase all of them. The methods share no state, so
' they can be called in any order; hiding and then showing leaves every terrain face visible.
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Public Class Class_tri

    ''' <summary>
    ''' Reads the value stored on the channel circle whose extended data is registered under
    ''' "ElneVo_KANAL" plus broj_s. It returns "0" when no such circle exists, when the circle has
    ''' no data for that application, or when the data holds fewer than two values.
    ''' </summary>
    Public Shared Function vrati_oibove_kanala(ByVal broj_s As String) As String

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' Stays "0" unless a value is read from the extended data, which covers the case where the
        ' selection finds nothing.
        Dim out_oibove As String = "0"

        Using tran As Transaction = db.TransactionManager.StartTransaction()
            Try

                Dim ID_COLLECCTION As New ObjectIdCollection
                Dim ptrArrayFilter(1) As TypedValue
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)

                ' Group code 1001 in a filter matches entities carrying extended data under that
                ' application name, so only circles tagged with this broj_s suffix are selected;
                ' for broj_s "3" the name is the prefix followed by 3.
                ptrArrayFilter.SetValue(New TypedValue(1001, "ESScad_KANAL" & broj_s), 1)

                Dim SelFil As New SelectionFilter(ptrArrayFilter)

                Dim ed2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor

                Dim eRes As PromptSelectionResult = ed2.SelectAll(SelFil)
                ' When nothing matches, the block is skipped and the transaction is committed with
                ' no changes.
                If eRes.Status = PromptStatus.OK Then

                    Dim sSet As SelectionSet = eRes.Value


                    ID_COLLECCTION = New ObjectIdCollection(sSet.GetObjectIds)
                    Dim item As Object

                    ' The loop body always returns, so only the first selected circle is read,
                    ' even if several carry the same name.
                    For Each item In ID_COLLECCTION

                        Dim acEnt As Entity = tran.GetObject(item, OpenMode.ForWrite)

                        Dim acRegAppTbl As RegAppTable
                        acRegAppTbl = tran.GetObject(db.RegAppTableId, OpenMode.ForRead)

                        ' The table was opened for read, so UpgradeOpen is needed before Add, and
                        ' AddNewlyCreatedDBObject hands the new record to the transaction.
                        If acRegAppTbl.Has("ESScad_KANAL" & broj_s) = False Then
                            acRegAppTbl.UpgradeOpen()
                            Dim acRegAppTblRec As New RegAppTableRecord
                            acRegAppTblRec.Name = "ESScad_KANAL" & broj_s
                            acRegAppTbl.Add(acRegAppTblRec)
                            tran.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                        End If


                        Dim brojac_xdata As Integer
                        brojac_xdata = 0

                        Dim rb1 As ResultBuffer
                        rb1 = acEnt.GetXDataForApplication("ESScad_KANAL" & broj_s)

                        ' Leaving here skips Commit, so the transaction is aborted and any record
                        ' added above is not kept.
                        If rb1 Is Nothing Then
                            acRegAppTbl.Dispose()
                            tran.Dispose()
                            Return out_oibove
                        End If

                        ' The buffer starts with the 1001 entry holding the application name, so
                        ' index 1 is the first stored value; for the name followed by 1000
                        ' "12345", the result is "12345". Later values are counted but ignored.
                        For Each tv1 As TypedValue In rb1
                            If brojac_xdata = 1 Then
                                out_oibove = tv1.Value.ToString
                            End If
                            brojac_xdata += 1

                        Next

                        ' Returning here also skips Commit, so the Using block disposes an
                        ' uncommitted transaction and nothing written in it is kept.
                        Return out_oibove

                    Next

                End If


                tran.Commit()
                tran.Dispose()
            Finally

            End Try
        End Using


        ' Reached when no circle was selected, returning the initial "0".
        Return out_oibove

    End Function

    Public Shared Sub sakrij_3d_teren()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim vis_kote As Double = 0.0

        Using tran As Transaction = db.TransactionManager.StartTransaction()
            Try

                Dim bt As BlockTable
                bt = tran.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                Dim btr As BlockTableRecord
                btr = tran.GetObject(bt(BlockTableRecord.ModelSpace), _
                OpenMode.ForWrite, False)

                Dim ID_COLLECCTION As ObjectIdCollection
                ' Top-level entries are ANDed: the layer is one of the two terrain layers (the <or
                ' ... or> pair), the type is 3DFACE, and group 60 is 0, the visible state. A
                ' visible 3DFACE on CP_UREDENI_TEREN matches; the same face on another layer, or a
                ' line on a terrain layer, does not.
                Dim ptrArrayFilter(5) As TypedValue
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.LayerName, "CP_POSTOJECI_TEREN"), 1)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.LayerName, "CP_UREDENI_TEREN"), 2)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Operator, "or>"), 3)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Start, "3DFACE"), 4)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Invisible, 0), 5)
                Dim SelFil As New SelectionFilter(ptrArrayFilter)

                Dim ed2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor

                Dim eRes As PromptSelectionResult = ed2.SelectAll(SelFil)
                ' SelectAll gives a non-OK status when nothing matches, for example when the faces
                ' are already hidden, and the method then leaves with the drawing unchanged.
                If eRes.Status <> PromptStatus.OK Then
                    tran.Dispose()
                    Exit Sub
                End If

                If eRes.Status = PromptStatus.OK Then

                    Dim sSet As SelectionSet = eRes.Value
                    ID_COLLECCTION = New ObjectIdCollection(sSet.GetObjectIds)
                    Dim item As Object

                    For Each item In ID_COLLECCTION

                        Dim acEnt As Entity = tran.GetObject(item, OpenMode.ForWrite)


                        ' The type check guards the assignment to Face; entities of any other
                        ' class are left as they are.
                        If TypeOf acEnt Is Face Then
                            Dim acFace As Face
                            acFace = acEnt

                            ' Hiding sets group 60 to 1, which is what PRIKAZI_3d_teren's filter
                            ' selects later.
                            acFace.Visible = False


                        End If

                    Next

                End If
                ' Commit keeps the changes; disposing the transaction without it would roll them
                ' back.
                tran.Commit()

            Finally

            End Try
        End Using
    End Sub

    Public Shared Sub PRIKAZI_3d_teren()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim vis_kote As Double = 0.0

        Using tran As Transaction = db.TransactionManager.StartTransaction()
            Try

                Dim bt As BlockTable
                bt = tran.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                Dim btr As BlockTableRecord
                btr = tran.GetObject(bt(BlockTableRecord.ModelSpace), _
                OpenMode.ForWrite, False)

                Dim ID_COLLECCTION As ObjectIdCollection
                Dim ptrArrayFilter(5) As TypedValue
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.LayerName, "CP_POSTOJECI_TEREN"), 1)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.LayerName, "CP_UREDENI_TEREN"), 2)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Operator, "or>"), 3)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Start, "3DFACE"), 4)
                ' Group 60 equal to 1 restricts the selection to hidden faces, the reverse of
                ' sakrij_3d_teren's filter; the other entries are the same.
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Invisible, 1), 5)
                Dim SelFil As New SelectionFilter(ptrArrayFilter)

                Dim ed2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor

                Dim eRes As PromptSelectionResult = ed2.SelectAll(SelFil)
                ' With no hidden terrain faces the method returns and nothing changes.
                If eRes.Status <> PromptStatus.OK Then
                    tran.Dispose()
                    Exit Sub
                End If

                If eRes.Status = PromptStatus.OK Then

                    Dim sSet As SelectionSet = eRes.Value
                    ID_COLLECCTION = New ObjectIdCollection(sSet.GetObjectIds)
                    Dim item As Object

                    For Each item In ID_COLLECCTION

                        Dim acEnt As Entity = tran.GetObject(item, OpenMode.ForWrite)


                        If TypeOf acEnt Is Face Then
                            Dim acFace As Face
                            acFace = acEnt

                            ' A shown face matches sakrij_3d_teren's filter again, so the two
                            ' methods can toggle the terrain repeatedly.
                            acFace.Visible = True


                        End If

                    Next

                End If
                tran.Commit()

            Finally

            End Try
        End Using
    End Sub

    Public Shared Sub obrisi_3d_teren()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim vis_kote As Double = 0.0

        Using tran As Transaction = db.TransactionManager.StartTransaction()
            Try

                Dim bt As BlockTable
                bt = tran.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                Dim btr As BlockTableRecord
                btr = tran.GetObject(bt(BlockTableRecord.ModelSpace), _
                OpenMode.ForWrite, False)

                Dim ID_COLLECCTION As ObjectIdCollection
                ' Nine entries: the layer pair and the type as in the other two methods, then a
                ' second <or ... or> pair over the two visibility values.
                Dim ptrArrayFilter(8) As TypedValue
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.LayerName, "CP_POSTOJECI_TEREN"), 1)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.LayerName, "CP_UREDENI_TEREN"), 2)

                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Operator, "or>"), 3)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Start, "3DFACE"), 4)
                ' Both visible faces and faces hidden by sakrij_3d_teren match this filter,
                ' so all of them are erased.
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Operator, "<or"), 5)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Invisible, 0), 6)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Invisible, 1), 7)
                ptrArrayFilter.SetValue(New TypedValue(DxfCode.Operator, "or>"), 8)
                Dim SelFil As New SelectionFilter(ptrArrayFilter)

                Dim ed2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor

                Dim eRes As PromptSelectionResult = ed2.SelectAll(SelFil)
                ' With no terrain faces in the drawing the method returns without changes.
                If eRes.Status <> PromptStatus.OK Then
                    tran.Dispose()
                    Exit Sub
                End If

                If eRes.Status = PromptStatus.OK Then

                    Dim sSet As SelectionSet = eRes.Value
                    ID_COLLECCTION = New ObjectIdCollection(sSet.GetObjectIds)
                    Dim item As Object

                    For Each item In ID_COLLECCTION

                        Dim acEnt As Entity = tran.GetObject(item, OpenMode.ForWrite)


                        If TypeOf acEnt Is Face Then
                            Dim acFace As Face
                            acFace = acEnt

                            ' Erase marks each face as erased inside the transaction; the erasure
                            ' is kept only once Commit runs below.
                            acFace.Erase()


                        End If

                    Next

                End If
                tran.Commit()

            Finally

            End Try
        End Using
    End Sub
End Class
