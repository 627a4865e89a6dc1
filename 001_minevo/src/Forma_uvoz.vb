' Imports drawing content tagged with particular extended-data application names from another
' drawing file into the active drawing's model space. One button handler does the work in a fixed
' order. First it cleans up the active drawing by exploding, recreating or erasing entities that
' carry those tags. Then it opens the chosen file, collects the ids of the tagged entities there,
' switches back to the original document and wblock-clones the collected entities into its model
' space. A separate Shown handler centres the form on the screen that holds mypalleteWD and hides
' its control box.
Imports System.IO
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime

Public Class Forma_uvoz
    ''' <summary>
    ''' Closes the form without importing anything.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Runs the whole import. Each stage opens and commits its own transaction, so an exception in
    ''' a later stage leaves the committed changes of earlier stages in the drawing.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        OpenFileDialog1.ShowDialog()

        ' The import runs only when FileName is not empty after the dialog closes; the form is
        ' closed at the end either way.
        If Not OpenFileDialog1.FileName = "" Then

            ' acDoc is captured here and reused at the end as the target of the clone, after
            ' another document has been made active.
            Dim acDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

            Dim acCurDb As Database = acDoc.Database

            ' Lock the current document
            Using acLckDoc As Bricscad.ApplicationServices.DocumentLock = acDoc.LockDocument()

                ' Versiranje svih objekata u targetu

                Dim acSSPrompt1 As Bricscad.EditorInput.PromptSelectionResult
                ' A one-entry filter: an entity matches when it carries extended data registered
                ' under the application name ESScad, whatever its type.
                Dim acTypValAr1(0) As Teigha.DatabaseServices.TypedValue
                acTypValAr1.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                Dim acSelFtr1 As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(acTypValAr1)
                Dim ed1 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

                ' SelectAll searches the whole drawing without prompting. When nothing matches,
                ' the status is not OK and the first cleanup pass is skipped.
                acSSPrompt1 = ed1.SelectAll(acSelFtr1)

                If acSSPrompt1.Status = Bricscad.EditorInput.PromptStatus.OK Then
                    ' This pass has its own transaction, which is opened only if the ESScad
                    ' selection succeeded.
                    Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

                        ' Get the block table record object
                        Dim acBlkTbl As BlockTable
                        acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                        ' Get the block table record object
                        Dim acBlkTblRec As BlockTableRecord
                        ' Model space is opened for write because the recreated copies are
                        ' appended to it.
                        acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                        ' Get the selection set
                        Dim acSSet = acSSPrompt1.Value

                        Dim acObjIdColl As New ObjectIdCollection()

                        ' The ids are copied out of the selection set before the loop, so entities
                        ' created during the loop (copies and explode results) are never visited
                        ' in this pass.
                        acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds())

                        Dim objId As ObjectId

                        For Each objId In acObjIdColl

                            ' Each entity is opened for write because any of the branches below
                            ' may erase it.
                            Dim acEnt As Entity = (CType(acTrans.GetObject(objId, OpenMode.ForWrite), Entity))

                            ' The type checks are separate Ifs, but the four types are distinct
                            ' classes, so each entity enters at most one branch. An erased block
                            ' reference passes the later checks without matching.
                            If TypeOf acEnt Is BlockReference Then
                                Dim acBlkRef As BlockReference = _
                                    CType(acEnt, BlockReference)
                                ' ExplodeToOwnerSpace adds the block's component entities to the
                                ' space that owns the reference, and then the reference itself is
                                ' erased.
                                acBlkRef.ExplodeToOwnerSpace()
                                acBlkRef.Erase()
                            End If

                            If TypeOf acEnt Is Line Then
                                Dim acLine As Line = _
                                    CType(acEnt, Line)

                                ' A fresh Line built from the end points carries only the
                                ' properties copied below, not the original's extended data. Once
                                ' the original is erased, the line stays in the drawing but is no
                                ' longer found by a selection on application name.
                                Dim acLine2 As Line = New Line(acLine.StartPoint, acLine.EndPoint)
                                acLine2.Layer = acLine.Layer
                                acLine2.ColorIndex = acLine.ColorIndex
                                acLine2.Linetype = acLine.Linetype
                                acLine2.LinetypeScale = acLine.LinetypeScale
                                acLine2.LineWeight = acLine.LineWeight

                                ' A new entity must be appended to its owner record and registered
                                ' with the transaction before commit. The copy always goes to
                                ' model space, whatever space the original was in.
                                acBlkTblRec.AppendEntity(acLine2)
                                acTrans.AddNewlyCreatedDBObject(acLine2, True)

                                ' The erase runs in the same transaction as the append, so an
                                ' abort before commit rolls back both together.
                                acLine.Erase()

                            End If

                            ' Text is rebuilt the same way as lines: a new DBText gets the
                            ' geometric and display properties, then the original is erased.
                            If TypeOf acEnt Is DBText Then
                                Dim acMText As DBText = _
                                    CType(acEnt, DBText)
                                Dim acMText2 As DBText = New DBText


                                acMText2.Position = acMText.Position
                                ' The justification modes are set before AlignmentPoint, so the
                                ' copy is placed by the same justification as the source.
                                acMText2.VerticalMode = acMText.VerticalMode
                                acMText2.HorizontalMode = acMText.HorizontalMode
                                acMText2.AlignmentPoint = acMText.AlignmentPoint

                                acMText2.Rotation = acMText.Rotation
                                acMText2.Height = acMText.Height

                                acMText2.WidthFactor = acMText.WidthFactor
                                acMText2.TextString = acMText.TextString
                                acMText2.Layer = acMText.Layer
                                acMText2.ColorIndex = acMText.ColorIndex
                                acMText2.LinetypeScale = acMText.LinetypeScale
                                acMText2.LineWeight = acMText.LineWeight

                                acBlkTblRec.AppendEntity(acMText2)
                                acTrans.AddNewlyCreatedDBObject(acMText2, True)

                                acMText.Erase()
                            End If

                        Next

                        ' Committing here makes the first pass permanent before the next pass
                        ' selects again. Erased entities are not returned by later SelectAll
                        ' calls.
                        acTrans.Commit()
                    End Using
                End If

                ' Versiranje KRUG, LINIJA, IME i STAC objekata u targetu
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

                    ' Get the block table record object
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                    ' Get the block table record object
                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim acObjIdColl As New ObjectIdCollection()
                    ' Seven-slot filter: the <OR and OR> operators bracket five application names,
                    ' so an entity matches when it carries extended data under any one of KRUG,
                    ' LINIJA, IME, STAC or STAC0.
                    Dim acTypValAr(6) As Teigha.DatabaseServices.TypedValue
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "<OR"), 0)
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "KRUG"), 1)
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "LINIJA"), 2)
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "IME"), 3)
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "STAC"), 4)
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "STAC0"), 5)
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "OR>"), 6)

                    Dim acSelFtr As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(acTypValAr)
                    Dim ed As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    Dim acSSPrompt As Bricscad.EditorInput.PromptSelectionResult = ed.SelectAll(acSelFtr)

                    ' The transaction was started before this check, and the commit below runs
                    ' whether or not anything matched.
                    If acSSPrompt.Status = Bricscad.EditorInput.PromptStatus.OK Then

                        Dim acSSet = acSSPrompt.Value
                        acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds)

                        Dim objId As ObjectId

                        For Each objId In acObjIdColl

                            Dim acEnt As Entity = (CType(acTrans.GetObject(objId, OpenMode.ForWrite), Entity))

                            ' Matched entities that are not lines, text or circles are left as
                            ' they are in this pass.
                            If TypeOf acEnt Is Line Then
                                Dim acLine As Line = CType(acEnt, Line)

                                Dim acLine2 As Line = New Line(acLine.StartPoint, acLine.EndPoint)
                                acLine2.Layer = acLine.Layer
                                acLine2.ColorIndex = acLine.ColorIndex
                                acLine2.Linetype = acLine.Linetype
                                acLine2.LinetypeScale = acLine.LinetypeScale
                                acLine2.LineWeight = acLine.LineWeight

                                acBlkTblRec.AppendEntity(acLine2)
                                acTrans.AddNewlyCreatedDBObject(acLine2, True)

                                acLine.Erase()
                            End If

                            If TypeOf acEnt Is DBText Then
                                Dim acMText As DBText = CType(acEnt, DBText)
                                Dim acMText2 As DBText = New DBText

                                acMText2.Position = acMText.Position
                                acMText2.VerticalMode = acMText.VerticalMode
                                acMText2.HorizontalMode = acMText.HorizontalMode
                                acMText2.AlignmentPoint = acMText.AlignmentPoint

                                acMText2.Rotation = acMText.Rotation
                                acMText2.Height = acMText.Height

                                acMText2.WidthFactor = acMText.WidthFactor
                                acMText2.TextString = acMText.TextString
                                acMText2.Layer = acMText.Layer
                                acMText2.ColorIndex = acMText.ColorIndex
                                acMText2.LinetypeScale = acMText.LinetypeScale
                                acMText2.LineWeight = acMText.LineWeight
                                ' This text copy also carries Visible over, so hidden text stays
                                ' hidden. The other two text copies in this method leave Visible
                                ' at the new object's default.
                                acMText2.Visible = acMText.Visible

                                acBlkTblRec.AppendEntity(acMText2)
                                acTrans.AddNewlyCreatedDBObject(acMText2, True)

                                acMText.Erase()
                            End If

                            ' Circles are recreated from centre and radius with their display
                            ' properties, dropping extended data as with lines.
                            If TypeOf acEnt Is Circle Then
                                Dim acCircle As Circle = CType(acEnt, Circle)
                                Dim acCircle2 As Circle = New Circle

                                acCircle2.Center = acCircle.Center
                                acCircle2.Radius = acCircle.Radius
                                acCircle2.Layer = acCircle.Layer
                                acCircle2.ColorIndex = acCircle.ColorIndex
                                acCircle2.Linetype = acCircle.Linetype
                                acCircle2.LinetypeScale = acCircle.LinetypeScale
                                acCircle2.LineWeight = acCircle.LineWeight

                                acBlkTblRec.AppendEntity(acCircle2)
                                acTrans.AddNewlyCreatedDBObject(acCircle2, True)

                                acCircle.Erase()
                            End If
                        Next
                    End If

                    ' Commit changes
                    acTrans.Commit()
                End Using

                ' Versiranje na krugove u targetu
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Dim acObjIdColl As New ObjectIdCollection()
                    Dim acTypValAr(1) As Teigha.DatabaseServices.TypedValue
                    ' Two filter entries with no operator between them are combined as AND: the
                    ' entity must be a circle and must carry extended data under ESScad_KANAL.
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "Circle,"), 0)
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL"), 1)

                    Dim acSelFtr As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(acTypValAr)
                    Dim ed As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    Dim acSSPrompt As Bricscad.EditorInput.PromptSelectionResult = ed.SelectAll(acSelFtr)

                    ' Unlike the earlier passes, these circles are not recreated; they are erased
                    ' outright.
                    If acSSPrompt.Status = Bricscad.EditorInput.PromptStatus.OK Then

                        Dim acSSet = acSSPrompt.Value
                        acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds)

                        Dim objId As ObjectId

                        For Each objId In acObjIdColl

                            Dim acEnt As Entity = (CType(acTrans.GetObject(objId, OpenMode.ForWrite), Entity))
                            ' Erase only marks the object as erased; the change becomes permanent
                            ' with the commit below.
                            acEnt.Erase()
                        Next
                    End If

                    ' Commit changes
                    acTrans.Commit()
                End Using

                ' Versiranje na krugove II 
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Dim acObjIdColl As New ObjectIdCollection()
                    Dim acTypValAr(1) As Teigha.DatabaseServices.TypedValue
                    ' Same erase-only pass as above, for circles tagged ESScad_POSTAVKE.
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "Circle,"), 0)
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_POSTAVKE"), 1)

                    Dim acSelFtr As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(acTypValAr)
                    Dim ed As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    Dim acSSPrompt As Bricscad.EditorInput.PromptSelectionResult = ed.SelectAll(acSelFtr)

                    If acSSPrompt.Status = Bricscad.EditorInput.PromptStatus.OK Then
                        Dim acSSet = acSSPrompt.Value
                        acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds)
                        Dim objId As ObjectId

                        For Each objId In acObjIdColl
                            Dim acEnt As Entity = (CType(acTrans.GetObject(objId, OpenMode.ForWrite), Entity))
                            acEnt.Erase()
                        Next
                    End If

                    ' Commit changes
                    acTrans.Commit()

                End Using

                ' Versiranje na krugove III
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Dim acObjIdColl As New ObjectIdCollection()
                    Dim acTypValAr(1) As Teigha.DatabaseServices.TypedValue
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "Circle,"), 0)
                    ' Same erase-only pass again, for circles tagged ESScad_BROJAC.
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_BROJAC"), 1)

                    Dim acSelFtr As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(acTypValAr)
                    Dim ed As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

                    Dim acSSPrompt As Bricscad.EditorInput.PromptSelectionResult = ed.SelectAll(acSelFtr)

                    If acSSPrompt.Status = Bricscad.EditorInput.PromptStatus.OK Then


                        Dim acSSet = acSSPrompt.Value
                        acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds)
                        Dim objId As ObjectId

                        For Each objId In acObjIdColl
                            Dim acEnt As Entity = (CType(acTrans.GetObject(objId, OpenMode.ForWrite), Entity))
                            acEnt.Erase()
                        Next

                    End If

                    ' Commit changes
                    acTrans.Commit()

                End Using



                ' Integer for the entry number
                Dim i As Integer = 0

                ' Indexed names are scanned for every i from 0 to 2000 inclusive. That is 2001
                ' SelectAll calls in all, whether or not any entity uses a given index.
                For i = 0 To 2000 Step 1

                    Dim acSelFtr As Bricscad.EditorInput.SelectionFilter
                    Dim ed As Bricscad.EditorInput.Editor
                    Dim acSSPrompt As Bricscad.EditorInput.PromptSelectionResult
                    Dim TypVal(6) As Teigha.DatabaseServices.TypedValue

                    TypVal.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "<OR"), 0)
                    ' For i = 7 the five names tried are ESS_KANAL_7_P, ESS_KANAL_7_N, ESScad_U7,
                    ' ESScad_KANAL7 and ESScad_KANAL_POSTAVKE_7. An entity matches when it carries
                    ' any one of them.
                    TypVal.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & i & "_P"), 1)
                    TypVal.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & i & "_N"), 2)
                    TypVal.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" & i), 3)
                    TypVal.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & i), 4)
                    TypVal.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & i), 5)
                    TypVal.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "OR>"), 6)

                    acSelFtr = New Bricscad.EditorInput.SelectionFilter(TypVal)
                    ed = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    acSSPrompt = ed.SelectAll(acSelFtr)

                    ' Ako imamo selektirane kanale onda radimo s njima

                    If acSSPrompt.Status = Bricscad.EditorInput.PromptStatus.OK Then

                        ' A transaction is opened only for indices that matched. Each one is
                        ' committed on its own, so an index's changes are in the database before
                        ' the next index is searched.
                        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

                            ' Get the block table record object
                            Dim acBlkTbl As BlockTable
                            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                            ' Get the block table record object
                            Dim acBlkTblRec As BlockTableRecord
                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                            ' Get the selection set
                            Dim acSSet = acSSPrompt.Value

                            Dim acObjIdColl As New ObjectIdCollection()

                            acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds())

                            Dim objId As ObjectId

                            For Each objId In acObjIdColl

                                Dim acEnt As Entity = (CType(acTrans.GetObject(objId, OpenMode.ForWrite), Entity))

                                ' Within an index group, circles are erased, block references are
                                ' exploded and then erased, and lines and text are recreated
                                ' without extended data. Other types are left untouched.
                                If TypeOf acEnt Is Circle Then
                                    Dim acCircle As Circle = _
                                        CType(acEnt, Circle)
                                    acCircle.Erase()
                                End If

                                If TypeOf acEnt Is BlockReference Then
                                    Dim acBlkRef As BlockReference = _
                                        CType(acEnt, BlockReference)
                                    acBlkRef.ExplodeToOwnerSpace()
                                    acBlkRef.Erase()
                                End If

                                If TypeOf acEnt Is Line Then
                                    Dim acLine As Line = CType(acEnt, Line)

                                    Dim acLin2 As Line = New Line(acLine.StartPoint, acLine.EndPoint)
                                    acLin2.Layer = acLine.Layer
                                    acLin2.ColorIndex = acLine.ColorIndex
                                    acLin2.Linetype = acLine.Linetype
                                    acLin2.LinetypeScale = acLine.LinetypeScale
                                    acLin2.LineWeight = acLine.LineWeight

                                    acBlkTblRec.AppendEntity(acLin2)
                                    acTrans.AddNewlyCreatedDBObject(acLin2, True)

                                    acLine.Erase()
                                End If

                                If TypeOf acEnt Is DBText Then
                                    Dim acMText As DBText = _
                                        CType(acEnt, DBText)
                                    Dim acMText2 As DBText = New DBText

                                    acMText2.Position = acMText.Position
                                    acMText2.VerticalMode = acMText.VerticalMode
                                    acMText2.HorizontalMode = acMText.HorizontalMode
                                    acMText2.AlignmentPoint = acMText.AlignmentPoint

                                    acMText2.Rotation = acMText.Rotation
                                    acMText2.Height = acMText.Height

                                    acMText2.WidthFactor = acMText.WidthFactor
                                    acMText2.TextString = acMText.TextString
                                    acMText2.Layer = acMText.Layer
                                    acMText2.ColorIndex = acMText.ColorIndex
                                    acMText2.LinetypeScale = acMText.LinetypeScale
                                    acMText2.LineWeight = acMText.LineWeight

                                    acBlkTblRec.AppendEntity(acMText2)
                                    acTrans.AddNewlyCreatedDBObject(acMText2, True)

                                    acMText.Erase()
                                End If

                            Next

                            acTrans.Commit()
                        End Using
                    End If
                Next

            End Using

            ' From here on the code works on the file picked in the dialog; the cleanup above has
            ' already been committed to the active drawing and its lock released.
            Dim cdm As Bricscad.ApplicationServices.DocumentCollection
            Dim acObjIdColl4 As ObjectIdCollection = New ObjectIdCollection

            cdm = Bricscad.ApplicationServices.Application.DocumentManager

            ' When the picked path does not exist, nothing is opened or imported and the method
            ' falls through to close the form.
            If System.IO.File.Exists(OpenFileDialog1.FileName) Then
                OpenDocument(OpenFileDialog1.FileName, False)


                ' acDoc2 is whatever document is active once OpenDocument returns, and the code
                ' relies on that being the drawing just opened.
                Dim acDoc2 = cdm.MdiActiveDocument

                Dim acCurDb2 As Database = acDoc2.Database

                ' Lock the new document
                Using acLckDoc As Bricscad.ApplicationServices.DocumentLock = acDoc2.LockDocument()

                    ' The clone below is called on acCurDb2, so every id gathered into
                    ' acObjIdColl4 must come from that database, as all three collections here do.
                    acObjIdColl4 = New ObjectIdCollection


                    ' SELEKTIRANJE ESSCAD KANALA


                    Dim acSSPrompt As Bricscad.EditorInput.PromptSelectionResult
                    ' First collection: every entity in the opened drawing that carries ESScad
                    ' extended data, whatever its type.
                    Dim acTypValAr(0) As Teigha.DatabaseServices.TypedValue
                    acTypValAr.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                    Dim acSelFtr As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(acTypValAr)
                    ' The editor taken here belongs to the active document, which at this point is
                    ' the opened source drawing, so the selections search that drawing.
                    Dim ed As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    acSSPrompt = ed.SelectAll(acSelFtr)

                    If acSSPrompt.Status = Bricscad.EditorInput.PromptStatus.OK Then
                        Using acTrans As Transaction = acCurDb2.TransactionManager.StartTransaction()

                            ' Get the block table record object
                            Dim acBlkTbl As BlockTable
                            acBlkTbl = acTrans.GetObject(acCurDb2.BlockTableId, OpenMode.ForRead)

                            ' Get the block table record object
                            Dim acBlkTblRec As BlockTableRecord
                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                            ' Get the selection set
                            Dim acSSet = acSSPrompt.Value

                            Dim acObjIdColl As New ObjectIdCollection()

                            acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds())

                            Dim objId As ObjectId

                            For Each objId In acObjIdColl
                                ' Entities are opened only to read their ids. Nothing is modified,
                                ' so the commit below leaves the source drawing's contents
                                ' unchanged.
                                Dim acEnt As Entity = (CType(acTrans.GetObject(objId, OpenMode.ForWrite), Entity))

                                acObjIdColl4.Add(acEnt.ObjectId)


                            Next

                            acTrans.Commit()
                        End Using
                    End If


                    ' SELEKTIRANJA VERTEX OBJEKATA SA KRUGOVIMa *****************************************************************



                    Dim acTypValAr2(5) As Teigha.DatabaseServices.TypedValue

                    ' Second collection: circles that carry any of ESScad_KANAL, ESScad_POSTAVKE
                    ' or ESScad_BROJAC. The type entry is ANDed with the bracketed OR group.
                    acTypValAr2.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Start, "Circle,"), 0)

                    acTypValAr2.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "<OR"), 1)

                    acTypValAr2.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL"), 2)
                    acTypValAr2.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_POSTAVKE"), 3)
                    acTypValAr2.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_BROJAC"), 4)

                    acTypValAr2.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "OR>"), 5)

                    Dim acSelFtr2 As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(acTypValAr2)
                    Dim ed2 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    Dim acSSPrompt2 As Bricscad.EditorInput.PromptSelectionResult = ed2.SelectAll(acSelFtr2)


                    If acSSPrompt2.Status = Bricscad.EditorInput.PromptStatus.OK Then

                        Using acTrans As Transaction = acCurDb2.TransactionManager.StartTransaction()


                            ' Get the block table record object
                            Dim acBlkTbl As BlockTable
                            acBlkTbl = acTrans.GetObject(acCurDb2.BlockTableId, OpenMode.ForRead)

                            ' Get the block table record object
                            Dim acBlkTblRec As BlockTableRecord
                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                            ' Get the selection set
                            Dim acSSet = acSSPrompt2.Value

                            Dim acObjIdColl3 As New ObjectIdCollection()

                            acObjIdColl3 = New ObjectIdCollection(acSSet.GetObjectIds())

                            Dim objId As ObjectId

                            For Each objId In acObjIdColl3

                                Dim acEnt As Entity = (CType(acTrans.GetObject(objId, OpenMode.ForWrite), Entity))

                                acObjIdColl4.Add(acEnt.ObjectId)


                            Next

                            acTrans.Commit()
                        End Using

                    End If

                    ' SELEKTIRANJE ESSCAD KANALA

                    ' Integer for the entry number
                    Dim i As Integer = 0

                    ' Third collection: for each i from 0 to 2000, entities tagged ESScad_KANAL
                    ' followed by i or ESScad_KANAL_POSTAVKE_ followed by i, for example
                    ' ESScad_KANAL12 or ESScad_KANAL_POSTAVKE_12 when i = 12. The other three
                    ' indexed names cleaned up in the active drawing are not searched for here.
                    For i = 0 To 2000 Step 1

                        Dim acSelFtr5 As Bricscad.EditorInput.SelectionFilter
                        Dim ed5 As Bricscad.EditorInput.Editor
                        Dim acSSPrompt5 As Bricscad.EditorInput.PromptSelectionResult
                        Dim TypVal5(3) As Teigha.DatabaseServices.TypedValue

                        TypVal5.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "<OR"), 0)
                        TypVal5.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & i), 1)
                        TypVal5.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & i), 2)
                        TypVal5.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.Operator, "OR>"), 3)

                        acSelFtr5 = New Bricscad.EditorInput.SelectionFilter(TypVal5)
                        ed5 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        acSSPrompt5 = ed5.SelectAll(acSelFtr5)

                        If acSSPrompt5.Status = Bricscad.EditorInput.PromptStatus.OK Then

                            Using acTrans As Transaction = acCurDb2.TransactionManager.StartTransaction()

                                ' Get the block table record object
                                Dim acBlkTbl As BlockTable
                                acBlkTbl = acTrans.GetObject(acCurDb2.BlockTableId, OpenMode.ForRead)

                                ' Get the block table record object
                                Dim acBlkTblRec As BlockTableRecord
                                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                                ' Get the selection set
                                Dim acSSet = acSSPrompt5.Value

                                Dim acObjIdColl5 As New ObjectIdCollection()

                                acObjIdColl5 = New ObjectIdCollection(acSSet.GetObjectIds())

                                Dim objId As ObjectId

                                For Each objId In acObjIdColl5

                                    Dim acEnt As Entity = (CType(acTrans.GetObject(objId, OpenMode.ForWrite), Entity))

                                    ' Ids from every index go into the same collection that holds
                                    ' the results of the two earlier collections.
                                    acObjIdColl4.Add(acEnt.ObjectId)
                                Next

                                acTrans.Commit()

                            End Using

                        End If

                    Next

                End Using

                ' Making the document captured at the start active again means the lock and
                ' transaction that follow act on the drawing being imported into.
                cdm.MdiActiveDocument = acDoc

                ' ********************************************************************************
                ' WBLOCK clone operation.

                Using acLckDoc2 As Bricscad.ApplicationServices.DocumentLock = acDoc.LockDocument()

                    ' The transaction on the destination database is used only to look up the
                    ' model space id; the clone writes into that database through the id.
                    Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                        Dim curBt As BlockTable = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                        ' Model space is opened read-only because only its ObjectId is needed, as
                        ' the owner for the clone.
                        Dim curBtr As BlockTableRecord = acTrans.GetObject(curBt(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                        ' idMap receives the source-to-clone id pairs; nothing here reads it after
                        ' the call.
                        Dim idMap As New IdMapping

                        ' Copies every collected entity from acCurDb2 into the active drawing's
                        ' model space. With DuplicateRecordCloning.Ignore, referenced records such
                        ' as layers or linetypes that already exist by name in the destination
                        ' keep the destination's definitions. Passing False makes the id
                        ' translation happen within this call rather than being deferred.
                        acCurDb2.WblockCloneObjects(acObjIdColl4, curBtr.ObjectId, idMap, DuplicateRecordCloning.Ignore, False)

                        acTrans.Commit()
                    End Using

                End Using
            End If

        End If

        ' This line is reached on every path, including an empty FileName or a missing file.
        Me.Close()

    End Sub

    Private Sub Forma_uvoz_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Positions the form once it is shown: it finds the screen that displays mypalleteWD and
    ''' centres the form on that screen's working area.
    ''' </summary>
    Private Sub Forma_uvoz_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim targetScreen As Screen = Screen.FromControl(mypalleteWD)

        For Each scrn As Screen In Screen.AllScreens

            ' Screens are matched by their string form, which includes bounds, working area and
            ' device name. When no entry matches, the position is left unchanged.
            If (scrn.ToString = targetScreen.ToString) Then
                ' Manual lets the Location set below take effect instead of a start-position rule.
                StartPosition = FormStartPosition.Manual

                Dim screenHeight As Integer = scrn.WorkingArea.Height
                Dim screenWidth As Integer = scrn.WorkingArea.Width

                ' The / operator divides as Double, and the result is rounded to Integer on
                ' assignment. For example, a 1041-pixel working area and a 300-pixel form give
                ' 520.5 - 150 = 370.5, which is stored as 370 by rounding to even.
                Dim Hcentral As Integer = (screenHeight / 2) - Me.Height / 2
                Dim Wcentral As Integer = (screenWidth / 2) - Me.Width / 2

                ' The centred offset is added to the chosen screen's top-left corner, so on a
                ' secondary screen the form lands on that screen rather than on the primary one.
                Location = scrn.Bounds.Location + New Point(Wcentral, Hcentral)
                Exit For
            End If

        Next

        ' Hiding the control box removes the title-bar buttons, which leaves the form's own
        ' buttons as the way to close it.
        ControlBox = False
    End Sub

End Class
