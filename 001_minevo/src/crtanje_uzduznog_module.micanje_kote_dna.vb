' Moves ESSO_KD block references to the Y of a picked point and updates the drawing objects linked
' to them through XData, all inside one transaction on the active document. For each matching
' block it reads its XData, then finds the ESSO_KT block on the same layer whose XData names the
' same identifier to get a reference point (tocka_rac). Only when the block's own XData identifier
' equals oib_r does it go on to edit anything. It then shifts the start points of lines that sit
' 0.1 to either side of the block and rewrites the linked TDI texts from tocka_rac and the new Y.
' Finally it passes the new elevation to promjeni_podatke_ro and moves the block itself. The XData
' strings are method-level variables shared by every loop, so a value read for one entity stays in
' place until a later read replaces it.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports ESS
Imports ESS.Constants
Imports ESS.Database
Imports ESS.Utility
Imports Teigha.Colors
Imports Teigha.GraphicsInterface
Imports Bricscad.Runtime
Imports Teigha.BoundaryRepresentation
Imports minevo.netDxf
Imports Bricscad.LayoutManager

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' Within this method, drawing Y converts to elevation as Y - tocka_pointera.Y + visina_kote_P,
    ''' so tocka_pointera is the point whose elevation is visina_kote_P. d_iskopa is added to the
    ''' TDI text value, and nova_tocka gives the target Y.
    ''' </summary>
    Public Sub micanje_kote_dna(ByVal oib_r As String, ByVal lejer_r As String, ByVal d_iskopa As Double, ByVal tocka_pointera As Point3d, ByVal visina_kote_P As Double, ByVal nova_tocka As Point3d)
        Dim cijev_r As String = "0"

        Dim tip_r As String
        Dim oib As String = "0"
        Dim oib_cijev As String
        Dim kota_dna As String = "0"
        Dim oib_lijevi As String
        Dim PT1d As String = "0" 'sirina iskopa Priv
        Dim oib_desni As String
        Dim oznaka_cijevi As String = "0"
        Dim PT1 As String
        Dim promjer As String = "0"
        Dim vrsta_t As String
        Dim vrsta_dna_s As String = "0"
        tip_r = "0"
        oib_cijev = "0"
        oib_lijevi = "0"
        oib_desni = "0"
        PT1 = "0"
        vrsta_t = "0"
        Dim prosjecni_iskop As String = "0"

        Dim mTransaction As Transaction
        Dim mDoc As Document
        mDoc = Application.DocumentManager.MdiActiveDocument
        Dim mDB As Database = mDoc.Database
        ' Every lookup and edit below uses this one transaction, so nothing is saved until the
        ' Commit at the end.
        mTransaction = mDB.TransactionManager.StartTransaction()
        Using (mTransaction)

            Dim tocka_rac As Point3d
            Dim tocka_bloka As Point3d

            Dim ids As ObjectIdCollection
            ids = New ObjectIdCollection 'najprije formiramo listu od ObjectIds

            Dim selectionType(2) As TypedValue 'najprije selekcija

            ' The filter matches blocks named ESSO_KD that carry XData under both the profile
            ' application (lejer_r & "_P") and the oib_r application.
            selectionType.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KD"), 0)
            selectionType.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, lejer_r & "_P"), 1)

            selectionType.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

            Dim SelectionFilter As SelectionFilter = New SelectionFilter(selectionType)


            Dim PromptSelectionResult As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(SelectionFilter)
            If (PromptSelectionResult.Status = PromptStatus.OK) Then
                Dim SelectionSet As SelectionSet = PromptSelectionResult.Value
                ids = New ObjectIdCollection(SelectionSet.GetObjectIds())
                For Each oId In ids
                    ' The block is opened for write because its Position is changed at the end of
                    ' the loop.
                    Dim oEnt As Entity = DirectCast(mTransaction.GetObject(oId, OpenMode.ForWrite), Entity)
                    Dim thisBlockRefence As BlockReference = DirectCast(oEnt, BlockReference)
                    tocka_bloka = thisBlockRefence.Position


                    Dim rd As ResultBuffer
                    Dim int_sc As Integer = 0
                    ' The XData is read under the block's own layer name plus "_P", not under
                    ' lejer_r, and the same key is used for the KT blocks, lines and texts below.
                    rd = oEnt.GetXDataForApplication(CType(thisBlockRefence, BlockReference).Layer & "_P")
                    ' Leaving here disposes the transaction without committing, so any edits
                    ' already made in this call are not saved.
                    If rd Is Nothing Then
                        mTransaction.Dispose()

                        Exit Sub
                    End If
                    ' Item 0 of the buffer is the application name, so counting starts at 1: item
                    ' 1 is the identifier, 2 kota_dna, 3 PT1d, 4 oznaka_cijevi, 5 promjer and 6
                    ' vrsta_dna_s. Missing trailing items keep their earlier values.
                    For Each tv As TypedValue In rd
                        If int_sc = 1 Then oib = (tv.Value).ToString

                        If int_sc = 2 Then kota_dna = (tv.Value).ToString

                        If int_sc = 3 Then PT1d = (tv.Value).ToString

                        If int_sc = 4 Then oznaka_cijevi = (tv.Value).ToString

                        If int_sc = 5 Then promjer = (tv.Value).ToString

                        If int_sc = 6 Then vrsta_dna_s = (tv.Value).ToString
                        int_sc += 1
                    Next
                    ' The decimal separator of the current culture is found by formatting 0.6 and
                    ' taking its second character. The stored strings are then switched to that
                    ' separator, so "12,35" becomes "12.35" when 0.6 prints as "0.6".
                    Dim ds As Double = 0.6

                    If Mid(ds.ToString, 2, 1) = "." Then
                        oib = oib.Replace(",", ".")
                        kota_dna = kota_dna.Replace(",", ".")
                        PT1d = PT1d.Replace(",", ".")
                        oznaka_cijevi = oznaka_cijevi.Replace(",", ".")
                        promjer = promjer.Replace(",", ".")
                        vrsta_dna_s = vrsta_dna_s.Replace(",", ".")

                    End If
                    If Mid(ds.ToString, 2, 1) = "," Then
                        oib = oib.Replace(".", ",")
                        kota_dna = kota_dna.Replace(".", ",")
                        PT1d = PT1d.Replace(".", ",")
                        oznaka_cijevi = oznaka_cijevi.Replace(".", ",")
                        promjer = promjer.Replace(".", ",")
                        vrsta_dna_s = vrsta_dna_s.Replace(".", ",")

                    End If
                    Dim ids_t As ObjectIdCollection
                    ids_t = New ObjectIdCollection 'najprije formiramo listu od ObjectIds
                    Dim selectionType_t(3) As TypedValue 'najprije selekcija

                    ' The ESSO_KT lookup is limited to the same layer as the current KD block and
                    ' to blocks that carry both XData applications.
                    selectionType_t.SetValue(New TypedValue(DxfCode.BlockName, "ESSO_KT"), 0)
                    selectionType_t.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, CType(thisBlockRefence, BlockReference).Layer & "_P"), 1)
                    selectionType_t.SetValue(New TypedValue(DxfCode.LayerName, CType(thisBlockRefence, BlockReference).Layer), 2)
                    selectionType_t.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 3)

                    Dim SelectionFilter_t As SelectionFilter = New SelectionFilter(selectionType_t)


                    Dim PromptSelectionResult_t As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(SelectionFilter_t)
                    If (PromptSelectionResult_t.Status = PromptStatus.OK) Then
                        Dim SelectionSet_t As SelectionSet = PromptSelectionResult_t.Value
                        ids_t = New ObjectIdCollection(SelectionSet_t.GetObjectIds())
                        For Each oId_t In ids_t

                            ' KT blocks are only read, never changed.
                            Dim oEnt_t As Entity = DirectCast(mTransaction.GetObject(oId_t, OpenMode.ForRead), Entity)
                            Dim thisBlockRefence_t As BlockReference = DirectCast(oEnt_t, BlockReference)


                            Dim rd_t As ResultBuffer
                            Dim int_sc_t As Integer = 0
                            rd_t = oEnt_t.GetXDataForApplication(CType(thisBlockRefence, BlockReference).Layer & "_P")
                            If rd_t Is Nothing Then
                                mTransaction.Dispose()

                                Exit Sub
                            End If
                            ' If a KT block has only the application name in its XData, this stays
                            ' empty, and it matches only an empty identifier.
                            Dim oznaka_cijevi_t As String = ""
                            For Each tv_t As TypedValue In rd_t
                                If int_sc_t = 1 Then oznaka_cijevi_t = (tv_t.Value).ToString

                                int_sc_t += 1
                            Next
                            ' When several KT blocks match, the last one wins. If none match,
                            ' tocka_rac keeps its earlier value, which is the origin (Y = 0) for
                            ' the first block.
                            If oznaka_cijevi_t = oib Then

                                tocka_rac = thisBlockRefence_t.Position
                            End If

                        Next

                    End If
                    ' Only the block whose stored identifier equals oib_r is edited. Other
                    ' selected blocks are read and then left unchanged.
                    If oib_r = oib Then
                        Dim oib_lit As Double = Math.Round(nova_tocka.Y - tocka_pointera.Y + visina_kote_P, 2)
                        Dim ids_z As ObjectIdCollection
                        ids_z = New ObjectIdCollection

                        Dim selectionType_z(1) As TypedValue 'najprije selekcija

                        ' The Line filter uses only the layer application, so lines from every
                        ' object on this profile are checked against the block position below.
                        selectionType_z.SetValue(New TypedValue(DxfCode.Start, "Line,"), 0)

                        selectionType_z.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, CType(thisBlockRefence, BlockReference).Layer & "_P"), 1)


                        Dim SelectionFilter_z As SelectionFilter = New SelectionFilter(selectionType_z)


                        Dim PromptSelectionResult_z As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(SelectionFilter_z)
                        If (PromptSelectionResult_z.Status = PromptStatus.OK) Then
                            Dim SelectionSet_z As SelectionSet = PromptSelectionResult_z.Value
                            ids_z = New ObjectIdCollection(SelectionSet_z.GetObjectIds())
                            For Each oId_z In ids_z

                                Dim oEnt_z As Entity = DirectCast(mTransaction.GetObject(oId_z, OpenMode.ForWrite), Entity)
                                Dim thisLine As Line = DirectCast(oEnt_z, Line)


                                Dim rd_z As ResultBuffer
                                Dim int_sc_z As Integer = 0
                                rd_z = oEnt_z.GetXDataForApplication(CType(thisBlockRefence, BlockReference).Layer & "_P")
                                If rd_z Is Nothing Then
                                    mTransaction.Dispose()

                                    Exit Sub
                                End If
                                ' These items fill the same shared variables later read for the
                                ' texts. The fields are, in order, identifier, side tag, a third
                                ' item, PT1, type and average excavation.
                                For Each tv_z As TypedValue In rd_z
                                    If int_sc_z = 1 Then oib_cijev = (tv_z.Value).ToString
                                    If int_sc_z = 2 Then oib_lijevi = (tv_z.Value).ToString
                                    If int_sc_z = 3 Then oib_desni = (tv_z.Value).ToString
                                    If int_sc_z = 4 Then PT1 = (tv_z.Value).ToString
                                    If int_sc_z = 5 Then vrsta_t = (tv_z.Value).ToString
                                    If int_sc_z = 6 Then prosjecni_iskop = (tv_z.Value).ToString
                                    int_sc_z += 1
                                Next
                                Dim ds_z As Double = 0.6

                                If Mid(ds_z.ToString, 2, 1) = "." Then
                                    oib_cijev = oib_cijev.Replace(",", ".")
                                    oib_lijevi = oib_lijevi.Replace(",", ".")
                                    oib_desni = oib_desni.Replace(",", ".")
                                    PT1 = PT1.Replace(",", ".")
                                    vrsta_t = vrsta_t.Replace(",", ".")
                                    prosjecni_iskop = prosjecni_iskop.Replace(",", ".")

                                End If
                                If Mid(ds_z.ToString, 2, 1) = "," Then
                                    oib_cijev = oib_cijev.Replace(".", ",")
                                    oib_lijevi = oib_lijevi.Replace(".", ",")
                                    oib_desni = oib_desni.Replace(".", ",")
                                    PT1 = PT1.Replace(".", ",")
                                    vrsta_t = vrsta_t.Replace(".", ",")
                                    prosjecni_iskop = prosjecni_iskop.Replace(".", ",")

                                End If

                                ' For LLS the line must start exactly at the block's Y and exactly
                                ' 0.1 to its left. The new start keeps that X, takes nova_tocka.Y,
                                ' and sets Z to 0.
                                If oib_lijevi = "LLS" Then
                                    If thisLine.StartPoint.Y = thisBlockRefence.Position.Y And thisLine.StartPoint.X = thisBlockRefence.Position.X - 0.1 Then
                                        thisLine.StartPoint = New Point3d(thisBlockRefence.Position.X - 0.1, nova_tocka.Y, 0)

                                    End If
                                End If
                                ' DLS is the mirror case, with the start point exactly 0.1 to the
                                ' right of the block.
                                If oib_lijevi = "DLS" Then
                                    If thisLine.StartPoint.Y = thisBlockRefence.Position.Y And thisLine.StartPoint.X = thisBlockRefence.Position.X + 0.1 Then
                                        thisLine.StartPoint = New Point3d(thisBlockRefence.Position.X + 0.1, nova_tocka.Y, 0)

                                    End If
                                End If
                            Next

                        End If

                        'radimo tekstove
                        Dim ids_zt As ObjectIdCollection
                        ids_zt = New ObjectIdCollection

                        Dim selectionType_zt(2) As TypedValue 'najprije selekcija

                        selectionType_zt.SetValue(New TypedValue(DxfCode.Start, "Text,"), 0)

                        selectionType_zt.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, CType(thisBlockRefence, BlockReference).Layer & "_P"), 1)
                        ' Unlike the lines, texts must also carry the oib_r application, so only
                        ' texts tied to this object are read.
                        selectionType_zt.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, oib_r), 2)

                        Dim SelectionFilter_zt As SelectionFilter = New SelectionFilter(selectionType_zt)


                        Dim PromptSelectionResult_zt As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(SelectionFilter_zt)
                        If (PromptSelectionResult_zt.Status = PromptStatus.OK) Then
                            Dim SelectionSet_zt As SelectionSet = PromptSelectionResult_zt.Value
                            ids_zt = New ObjectIdCollection(SelectionSet_zt.GetObjectIds())
                            For Each oId_zt In ids_zt

                                Dim oEnt_zt As Entity = DirectCast(mTransaction.GetObject(oId_zt, OpenMode.ForWrite), Entity)
                                Dim thisText As DBText = DirectCast(oEnt_zt, DBText)


                                Dim rd_zt As ResultBuffer
                                Dim int_sc_zt As Integer = 0
                                rd_zt = oEnt_zt.GetXDataForApplication(CType(thisBlockRefence, BlockReference).Layer & "_P")
                                If rd_zt Is Nothing Then
                                    mTransaction.Dispose()

                                    Exit Sub
                                End If
                                For Each tv_zt As TypedValue In rd_zt

                                    If int_sc_zt = 1 Then oib_cijev = (tv_zt.Value).ToString

                                    If int_sc_zt = 2 Then oib_lijevi = (tv_zt.Value).ToString

                                    If int_sc_zt = 3 Then oib_desni = (tv_zt.Value).ToString

                                    If int_sc_zt = 4 Then PT1 = (tv_zt.Value).ToString

                                    If int_sc_zt = 5 Then vrsta_t = (tv_zt.Value).ToString

                                    If int_sc_zt = 6 Then prosjecni_iskop = (tv_zt.Value).ToString
                                    int_sc_zt += 1
                                Next
                                Dim ds_z As Double = 0.6

                                If Mid(ds_z.ToString, 2, 1) = "." Then
                                    oib_cijev = oib_cijev.Replace(",", ".")
                                    oib_lijevi = oib_lijevi.Replace(",", ".")
                                    oib_desni = oib_desni.Replace(",", ".")
                                    PT1 = PT1.Replace(",", ".")
                                    vrsta_t = vrsta_t.Replace(",", ".")
                                    prosjecni_iskop = prosjecni_iskop.Replace(",", ".")

                                End If
                                If Mid(ds_z.ToString, 2, 1) = "," Then
                                    oib_cijev = oib_cijev.Replace(".", ",")
                                    oib_lijevi = oib_lijevi.Replace(".", ",")
                                    oib_desni = oib_desni.Replace(".", ",")
                                    PT1 = PT1.Replace(".", ",")
                                    vrsta_t = vrsta_t.Replace(".", ",")
                                    prosjecni_iskop = prosjecni_iskop.Replace(".", ",")

                                End If

                                ' The TDI text is rewritten only when its XData identifier equals
                                ' the one read from the KD block.
                                If oib_lijevi = "TDI" And oib = oib_cijev Then
                                    ' The pointer terms cancel, so the text becomes tocka_rac.Y -
                                    ' nova_tocka.Y + d_iskopa. For example, 10 - 8.5 + 0.3 = 1.8.
                                    thisText.TextString = CType(tocka_rac.Y - tocka_pointera.Y + visina_kote_P - (nova_tocka.Y - tocka_pointera.Y + visina_kote_P) + d_iskopa, String)
                                    ' The value goes through a string and back to Double, which
                                    ' relies on the culture separator set earlier. It is then
                                    ' fixed to two decimals, so 1.8 shows as "1.80".
                                    thisText.TextString = Format(CType(thisText.TextString, Double), "0.00")

                                End If

                            Next

                            ' This gives the new elevation at nova_tocka. For example,
                            ' nova_tocka.Y 108.5, tocka_pointera.Y 100 and visina_kote_P 250 give
                            ' 258.5, which is then formatted as "258.50".
                            Dim oib_l_p As String = nova_tocka.Y - tocka_pointera.Y + visina_kote_P '19.06.2013.
                            oib_l_p = Format(CType(oib_l_p, Double), "0.00")
                            ' This call runs only when the text selection succeeded, because it
                            ' sits inside that If block.
                            promjeni_podatke_ro(oib, tocka_rac.Y, oib_l_p, "KD", CType(thisBlockRefence, BlockReference).Layer)

                        End If

                        ' The block keeps its X and moves to nova_tocka.Y. The line checks above
                        ' compare against its old Position, so this move has to come after them.
                        thisBlockRefence.Position = New Point3d(thisBlockRefence.Position.X, nova_tocka.Y, 0)

                    End If
                Next


            End If

            ' Committing saves the changes to the lines, texts and blocks. The explicit Dispose
            ' and the end of the Using block both release the transaction afterwards.
            mTransaction.Commit()
            mTransaction.Dispose()


        End Using

    End Sub

End Module
