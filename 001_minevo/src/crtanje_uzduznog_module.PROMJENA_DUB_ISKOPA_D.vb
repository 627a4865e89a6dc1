' Recomputes the depth labels that belong to surveyed block references in the active BricsCAD
' drawing. Every "ESSO_KT" block is selected using a filter built from the given layer key and
' identifier. For each block, the text entities tagged with that block's layer plus "_P" are
' selected. Each text's extended data is read into positional fields and its decimal separators
' are adjusted to the current culture. Matching texts get the block's Y minus the supplied
' dig-level Y, formatted to two decimals. One transaction covers all edits and is committed only
' if no required extended data is missing.
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports Teigha.Colors

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and every path returns 0. The value of
    ''' oib_r is used both as a filter application name and as the value compared with a text's
    ''' first data field.
    ''' </summary>
    Public Function PROMJENA_DUB_ISKOPA_D(ByVal oib_r As String, ByVal lejer_r As String, ByVal Y_KOORDINATA_DUB_ISKOPA As Double)

        ' These hold the current text's extended-data fields. A field that is absent from a
        ' shorter buffer keeps the value read from the previous text.
        Dim broj_K As String = "0"
        Dim TIP_IZMJERE As String = "0"
        Dim oib_T As String = "0"
        Dim X_os_1 As String = "0"
        Dim Y_os_1 As String = "0"
        Dim X_os_2 As String = "0"
        Dim Y_os_2 As String = "0"


        Dim acCurDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acCurDoc.Database


        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim selRes As PromptSelectionResult


            Dim acSSet As SelectionSet

            Dim colLejera As New ObjectIdCollection

            Dim TvTYPE(2) As TypedValue

            ' The filter combines the block name with two extended-data application names: the
            ' layer key plus "_P" and the identifier.
            TvTYPE.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
            TvTYPE.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, lejer_r & "_P"), 1)
            TvTYPE.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

            Dim selLFilter As New SelectionFilter(TvTYPE)

            Dim edL As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            selRes = edL.SelectAll(selLFilter)

            If selRes.Status = PromptStatus.OK Then

                acSSet = selRes.Value
                colLejera = New ObjectIdCollection(acSSet.GetObjectIds())

                For Each id As ObjectId In colLejera
                    Dim acEntT As Entity = acTrans.GetObject(id, OpenMode.ForWrite)
                    Dim TBLOCK As BlockReference = DirectCast(acEntT, BlockReference)
                    Dim brojac_x As Integer = 0
                    ' The lookup uses the block's own layer plus "_P", not lejer_r, and the same
                    ' key is used for the text filter and reads below.
                    Dim acResBuf = acEntT.GetXDataForApplication(TBLOCK.Layer & "_P")

                    ' Leaving without Commit discards every text already rewritten in this call.
                    If acResBuf Is Nothing Then
                        acTrans.Dispose()
                        Return 0
                    End If

                    Dim colDubinaBi As New ObjectIdCollection

                    Dim TvDUBINA(2) As TypedValue

                    ' Selects only single-line TEXT entities, which is why the cast to DBText
                    ' below holds.
                    TvDUBINA.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)
                    TvDUBINA.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, TBLOCK.Layer & "_P"), 1)
                    TvDUBINA.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

                    Dim selDFilter As New SelectionFilter(TvDUBINA)


                    Dim ed As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

                    Dim selResD As PromptSelectionResult = ed.SelectAll(selDFilter)
                    If selResD.Status = PromptStatus.OK Then

                        Dim acSSetD As SelectionSet = selResD.Value
                        colDubinaBi = New ObjectIdCollection(acSSetD.GetObjectIds())

                        For Each idD As ObjectId In colDubinaBi
                            Dim acEntD As Entity = acTrans.GetObject(idD, OpenMode.ForWrite)

                            Dim ent__DUBIN As DBText = DirectCast(acEntD, DBText)
                            Dim brojac_x_x As Integer = 0

                            Dim ENTTITETRESBUFFER = acEntD.GetXDataForApplication(TBLOCK.Layer & "_P")

                            If ENTTITETRESBUFFER Is Nothing Then
                                acTrans.Dispose()
                                Return 0
                            End If


                            Dim thisKVV As New TypedValue
                            Dim str2 As Double

                            ' Index 0 is the application name. Indexes 1 to 6 fill X_os_1, oib_T,
                            ' Y_os_1, X_os_2, Y_os_2 and TIP_IZMJERE, and any later entries are
                            ' ignored.
                            For Each thisKVV In ENTTITETRESBUFFER
                                If brojac_x_x = 1 Then
                                    X_os_1 = thisKVV.Value.ToString()
                                End If
                                If brojac_x_x = 2 Then
                                    oib_T = thisKVV.Value.ToString()
                                End If
                                If brojac_x_x = 3 Then
                                    Y_os_1 = thisKVV.Value.ToString()
                                End If
                                If brojac_x_x = 4 Then
                                    X_os_2 = thisKVV.Value.ToString()
                                End If


                                If brojac_x_x = 5 Then
                                    Y_os_2 = thisKVV.Value.ToString()
                                End If
                                If brojac_x_x = 6 Then
                                    TIP_IZMJERE = thisKVV.Value.ToString()
                                End If
                                brojac_x_x += 1


                            Next thisKVV
                            ' This is a probe value. Its string form shows the current culture's
                            ' decimal separator, for example "0.6" or "0,6".
                            str2 = 0.6

                            ' The second character of the probe string is the separator. With
                            ' "0.6", commas in the stored fields become points, so they match
                            ' numbers formatted by the running culture.
                            If Mid(str2.ToString(), 2, 1) = "." Then

                                X_os_1 = X_os_1.Replace(",", ".")
                                oib_T = oib_T.Replace(",", ".")
                                Y_os_1 = Y_os_1.Replace(",", ".")
                                X_os_2 = X_os_2.Replace(",", ".")
                                Y_os_2 = Y_os_2.Replace(",", ".")
                                TIP_IZMJERE = TIP_IZMJERE.Replace(",", ".")

                            End If


                            If Mid(str2.ToString(), 2, 1) = "," Then

                                X_os_1 = X_os_1.Replace(".", ",")
                                oib_T = oib_T.Replace(".", ",")
                                Y_os_1 = Y_os_1.Replace(".", ",")
                                X_os_2 = X_os_2.Replace(".", ",")
                                Y_os_2 = Y_os_2.Replace(".", ",")
                                TIP_IZMJERE = TIP_IZMJERE.Replace(".", ",")


                            End If

                            ' Only texts marked "TDID" whose first field equals the identifier are
                            ' rewritten.
                            If oib_T = "TDID" And oib_r = X_os_1 Then

                                ' The Double is implicitly converted to text and then reformatted.
                                ' For example, a block at Y 105.3 with a dig level of 102.15 gives
                                ' "3.15".
                                ent__DUBIN.TextString = TBLOCK.Position.Y - Y_KOORDINATA_DUB_ISKOPA
                                ent__DUBIN.TextString = Format(CType(ent__DUBIN.TextString, Double), "0.00")
                            End If

                        Next

                    End If


                Next id

            End If

            ' Commits all rewritten labels at once.
            acTrans.Commit()
            acTrans.Dispose()

        End Using


        Return 0

    End Function


End Module
