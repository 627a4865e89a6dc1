' Lets the user pick a block reference that carries ESScad XData, rotate it interactively with
' rotateBlockJig and, for label blocks, turn and justify the texts inside its block definition to
' suit the new angle. rotacija_objekta reads up to 30 XData values into G_PODATAK_1..30 and
' converts their decimal separators to the current culture's separator. Entry 2 then decides
' whether the block is handled at all. The module-level fields rotacija1, identifikator1, kut90,
' kut180 and ESS_I_OKNA are shared with code outside this method, and identifikator1 carries the
' outcome of the drag back here. Ponovo_ro only forwards its 31 strings, unchanged and in the same
' order, to ro.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry
Partial Module Module1
    ''' <summary>
    ''' Passes all 31 strings straight through to ro with no checks of its own, so callers must
    ''' supply them in the order ro expects.
    ''' </summary>
    Sub Ponovo_ro(ByVal G_PODATAK_0 As String, ByVal G_PODATAK_1 As String, ByVal G_PODATAK_2 As String, ByVal G_PODATAK_3 As String, ByVal G_PODATAK_4 As String, ByVal G_PODATAK_5 As String, ByVal G_PODATAK_6 As String, ByVal G_PODATAK_7 As String, ByVal G_PODATAK_8 As String, ByVal G_PODATAK_9 As String, ByVal G_PODATAK_10 As String, ByVal G_PODATAK_11 As String, ByVal G_PODATAK_12 As String, ByVal G_PODATAK_13 As String, ByVal G_PODATAK_14 As String, ByVal G_PODATAK_15 As String, ByVal G_PODATAK_16 As String, ByVal G_PODATAK_17 As String, ByVal G_PODATAK_18 As String, ByVal G_PODATAK_19 As String, ByVal G_PODATAK_20 As String, ByVal G_PODATAK_21 As String, ByVal G_PODATAK_22 As String, ByVal G_PODATAK_23 As String, ByVal G_PODATAK_24 As String, ByVal G_PODATAK_25 As String, ByVal G_PODATAK_26 As String, ByVal G_PODATAK_27 As String, ByVal G_PODATAK_28 As String, ByVal G_PODATAK_29 As String, ByVal G_PODATAK_30 As String)
        ro(G_PODATAK_0, G_PODATAK_1, G_PODATAK_2, G_PODATAK_3, G_PODATAK_4, G_PODATAK_5, G_PODATAK_6, G_PODATAK_7, G_PODATAK_8, G_PODATAK_9, G_PODATAK_10, G_PODATAK_11, G_PODATAK_12, G_PODATAK_13, G_PODATAK_14, G_PODATAK_15, G_PODATAK_16, G_PODATAK_17, G_PODATAK_18, G_PODATAK_19, G_PODATAK_20, G_PODATAK_21, G_PODATAK_22, G_PODATAK_23, G_PODATAK_24, G_PODATAK_25, G_PODATAK_26, G_PODATAK_27, G_PODATAK_28, G_PODATAK_29, G_PODATAK_30)
    End Sub
    ''' <summary>
    ''' Prompts for one entity, accepts only block references and works on the pick inside a single
    ''' transaction. Nothing is changed unless the block has ESScad XData whose entry 2 is
    ''' "REVIZIJSKO OKNO" or "TEKST RO".
    ''' </summary>
    Public Sub rotacija_objekta()
        ' brojac is the index of the XData value being read. PROMENA becomes 1 only when texts
        ' inside a block definition were laid out again, and that later triggers a regen.
        Dim brojac As Integer = 0
        Dim PROMENA As Integer = 0
        ' Every entry starts as "0", so a block with fewer XData values keeps "0" in the missing
        ' entries instead of Nothing, and the Replace calls below never receive Nothing.
        Dim G_PODATAK_1 As String = "0"
        Dim G_PODATAK_2 As String = "0"
        Dim G_PODATAK_3 As String = "0"
        Dim G_PODATAK_4 As String = "0"
        Dim G_PODATAK_5 As String = "0"
        Dim G_PODATAK_6 As String = "0"
        Dim G_PODATAK_7 As String = "0"
        Dim G_PODATAK_8 As String = "0"
        Dim G_PODATAK_9 As String = "0"
        Dim G_PODATAK_10 As String = "0"
        Dim G_PODATAK_11 As String = "0"
        Dim G_PODATAK_12 As String = "0"
        Dim G_PODATAK_13 As String = "0"
        Dim G_PODATAK_14 As String = "0"
        Dim G_PODATAK_15 As String = "0"
        Dim G_PODATAK_16 As String = "0"
        Dim G_PODATAK_17 As String = "0"
        Dim G_PODATAK_18 As String = "0"
        Dim G_PODATAK_19 As String = "0"
        Dim G_PODATAK_20 As String = "0"
        Dim G_PODATAK_21 As String = "0"
        Dim G_PODATAK_22 As String = "0"
        Dim G_PODATAK_23 As String = "0"
        Dim G_PODATAK_24 As String = "0"
        Dim G_PODATAK_25 As String = "0"
        Dim G_PODATAK_26 As String = "0"
        Dim G_PODATAK_27 As String = "0"
        Dim G_PODATAK_28 As String = "0"
        Dim G_PODATAK_29 As String = "0"
        Dim G_PODATAK_30 As String = "0"
        Dim G_PODATAK_0 As String = "0"
        Dim document As Document
        Dim db As Database
        document = Application.DocumentManager.MdiActiveDocument
        db = document.Database
        Dim eD As PromptEntityOptions
        Dim editor As Editor
        Dim ress As Object
        Dim ress_stat As Object
        eD = New PromptEntityOptions(vbLf & "Oznacite revizijsko okno ili tekst okna:")
        editor = document.Editor
        eD.SetRejectMessage("Niste oznacili dobar objekat:" & vbNewLine)
        ' With exact match set to True, classes derived from BlockReference are rejected as well.
        ' Any other pick shows the reject message, and the prompt asks again.
        eD.AddAllowedClass(GetType(BlockReference), True)
        ' ress and ress_stat are declared As Object, so status and objectid are resolved
        ' late-bound at run time.
        ress = editor.GetEntity(eD)
        ress_stat = ress.status
        ' Only OK does any work. Cancel falls through and does nothing, and Error leaves at once.
        Select Case ress_stat
            Case PromptStatus.OK
                Using trans As Transaction = db.TransactionManager.StartTransaction()
                    ' The picked entity is opened for write at once, because the jig may change
                    ' its Rotation and the code below may need to restore it.
                    Dim ent As Entity = ress.objectid.getobject(OpenMode.ForWrite)
                    If TypeOf ent Is BlockReference Then
                        Dim blkref As BlockReference = ent
                        ' blkref_temp keeps the rotation from before the drag so that a rejected
                        ' drag can put it back. rotacija1 hands the same value to code outside
                        ' this method.
                        Dim blkref_temp As Double = blkref.Rotation
                        rotacija1 = blkref.Rotation
                        ' The ESScad application name is registered if it is absent, because
                        ' GetXDataForApplication looks XData up by that name.
                        Dim rat As RegAppTable = trans.GetObject(db.RegAppTableId, OpenMode.ForRead)
                        If Not rat.Has("ESScad") Then
                            rat.UpgradeOpen()
                            Dim ratr As New RegAppTableRecord()
                            ratr.Name = "ESScad"
                            rat.Add(ratr)
                            trans.AddNewlyCreatedDBObject(ratr, True)
                        End If
                        Dim rb2 As ResultBuffer = ent.GetXDataForApplication("ESScad")
                        If rb2 Is Nothing Then
                            rat.Dispose()
                            trans.Dispose()
                            ' The transaction is disposed without a commit, so a "ElneVo" record
                            ' added just above is discarded as well. Blocks without this XData are
                            ' never rotated.
                            Exit Sub
                        End If
                        ' Index 0 is skipped, because the buffer returned for one application
                        ' begins with the application name. Values 1 to 30 are copied as text, and
                        ' any value past index 30 is read but dropped. Example: a buffer holding
                        ' the name plus 9 values fills entries 1 to 9 and leaves entries 10 to 30
                        ' at "0".
                        For Each tv As TypedValue In rb2
                            If brojac = 1 Then G_PODATAK_1 = tv.Value.ToString
                            If brojac = 2 Then G_PODATAK_2 = tv.Value.ToString
                            If brojac = 3 Then G_PODATAK_3 = tv.Value.ToString
                            If brojac = 4 Then G_PODATAK_4 = tv.Value.ToString
                            If brojac = 5 Then G_PODATAK_5 = tv.Value.ToString
                            If brojac = 6 Then G_PODATAK_6 = tv.Value.ToString
                            If brojac = 7 Then G_PODATAK_7 = tv.Value.ToString
                            If brojac = 8 Then G_PODATAK_8 = tv.Value.ToString
                            If brojac = 9 Then G_PODATAK_9 = tv.Value.ToString
                            If brojac = 10 Then G_PODATAK_10 = tv.Value.ToString
                            If brojac = 11 Then G_PODATAK_11 = tv.Value.ToString
                            If brojac = 12 Then G_PODATAK_12 = tv.Value.ToString
                            If brojac = 13 Then G_PODATAK_13 = tv.Value.ToString
                            If brojac = 14 Then G_PODATAK_14 = tv.Value.ToString
                            If brojac = 15 Then G_PODATAK_15 = tv.Value.ToString
                            If brojac = 16 Then G_PODATAK_16 = tv.Value.ToString
                            If brojac = 17 Then G_PODATAK_17 = tv.Value.ToString
                            If brojac = 18 Then G_PODATAK_18 = tv.Value.ToString
                            If brojac = 19 Then G_PODATAK_19 = tv.Value.ToString
                            If brojac = 20 Then G_PODATAK_20 = tv.Value.ToString
                            If brojac = 21 Then G_PODATAK_21 = tv.Value.ToString
                            If brojac = 22 Then G_PODATAK_22 = tv.Value.ToString
                            If brojac = 23 Then G_PODATAK_23 = tv.Value.ToString
                            If brojac = 24 Then G_PODATAK_24 = tv.Value.ToString
                            If brojac = 25 Then G_PODATAK_25 = tv.Value.ToString
                            If brojac = 26 Then G_PODATAK_26 = tv.Value.ToString
                            If brojac = 27 Then G_PODATAK_27 = tv.Value.ToString
                            If brojac = 28 Then G_PODATAK_28 = tv.Value.ToString
                            If brojac = 29 Then G_PODATAK_29 = tv.Value.ToString
                            If brojac = 30 Then G_PODATAK_30 = tv.Value.ToString
                            brojac += 1
                        Next
                        ' 0.6 is formatted with the current culture, so the second character of
                        ' its text is the decimal separator: "0.6" gives "." and "0,6" gives ",".
                        Dim F_REGIONALNI_SET As Double = 0.6
                        ' Entries 2 to 30 are rewritten to use that separator so that they read as
                        ' numbers under this culture. Entry 1 is left as stored. Example: under a
                        ' comma culture "12.5" becomes "12,5".
                        If Mid(F_REGIONALNI_SET.ToString, 2, 1) = "." Then
                            G_PODATAK_2 = G_PODATAK_2.Replace(",", ".")
                            G_PODATAK_3 = G_PODATAK_3.Replace(",", ".")
                            G_PODATAK_4 = G_PODATAK_4.Replace(",", ".")
                            G_PODATAK_5 = G_PODATAK_5.Replace(",", ".")
                            G_PODATAK_6 = G_PODATAK_6.Replace(",", ".")
                            G_PODATAK_7 = G_PODATAK_7.Replace(",", ".")
                            G_PODATAK_8 = G_PODATAK_8.Replace(",", ".")
                            G_PODATAK_9 = G_PODATAK_9.Replace(",", ".")
                            G_PODATAK_10 = G_PODATAK_10.Replace(",", ".")
                            G_PODATAK_11 = G_PODATAK_11.Replace(",", ".")
                            G_PODATAK_12 = G_PODATAK_12.Replace(",", ".")
                            G_PODATAK_13 = G_PODATAK_13.Replace(",", ".")
                            G_PODATAK_14 = G_PODATAK_14.Replace(",", ".")
                            G_PODATAK_15 = G_PODATAK_15.Replace(",", ".")
                            G_PODATAK_16 = G_PODATAK_16.Replace(",", ".")
                            G_PODATAK_17 = G_PODATAK_17.Replace(",", ".")
                            G_PODATAK_18 = G_PODATAK_18.Replace(",", ".")
                            G_PODATAK_19 = G_PODATAK_19.Replace(",", ".")
                            G_PODATAK_20 = G_PODATAK_20.Replace(",", ".")
                            G_PODATAK_21 = G_PODATAK_21.Replace(",", ".")
                            G_PODATAK_22 = G_PODATAK_22.Replace(",", ".")
                            G_PODATAK_23 = G_PODATAK_23.Replace(",", ".")
                            G_PODATAK_24 = G_PODATAK_24.Replace(",", ".")
                            G_PODATAK_25 = G_PODATAK_25.Replace(",", ".")
                            G_PODATAK_26 = G_PODATAK_26.Replace(",", ".")
                            G_PODATAK_27 = G_PODATAK_27.Replace(",", ".")
                            G_PODATAK_28 = G_PODATAK_28.Replace(",", ".")
                            G_PODATAK_29 = G_PODATAK_29.Replace(",", ".")
                            G_PODATAK_30 = G_PODATAK_30.Replace(",", ".")
                        End If
                        ' Only one of the two branches can run, because the separator is a single
                        ' character. In a culture with some other separator neither branch runs,
                        ' and the entries stay as stored.
                        If Mid(F_REGIONALNI_SET.ToString, 2, 1) = "," Then
                            G_PODATAK_2 = G_PODATAK_2.Replace(".", ",")
                            G_PODATAK_3 = G_PODATAK_3.Replace(".", ",")
                            G_PODATAK_4 = G_PODATAK_4.Replace(".", ",")
                            G_PODATAK_5 = G_PODATAK_5.Replace(".", ",")
                            G_PODATAK_6 = G_PODATAK_6.Replace(".", ",")
                            G_PODATAK_7 = G_PODATAK_7.Replace(".", ",")
                            G_PODATAK_8 = G_PODATAK_8.Replace(".", ",")
                            G_PODATAK_9 = G_PODATAK_9.Replace(".", ",")
                            G_PODATAK_10 = G_PODATAK_10.Replace(".", ",")
                            G_PODATAK_11 = G_PODATAK_11.Replace(".", ",")
                            G_PODATAK_12 = G_PODATAK_12.Replace(".", ",")
                            G_PODATAK_13 = G_PODATAK_13.Replace(".", ",")
                            G_PODATAK_14 = G_PODATAK_14.Replace(".", ",")
                            G_PODATAK_15 = G_PODATAK_15.Replace(".", ",")
                            G_PODATAK_16 = G_PODATAK_16.Replace(".", ",")
                            G_PODATAK_17 = G_PODATAK_17.Replace(".", ",")
                            G_PODATAK_18 = G_PODATAK_18.Replace(".", ",")
                            G_PODATAK_19 = G_PODATAK_19.Replace(".", ",")
                            G_PODATAK_20 = G_PODATAK_20.Replace(".", ",")
                            G_PODATAK_21 = G_PODATAK_21.Replace(".", ",")
                            G_PODATAK_22 = G_PODATAK_22.Replace(".", ",")
                            G_PODATAK_23 = G_PODATAK_23.Replace(".", ",")
                            G_PODATAK_24 = G_PODATAK_24.Replace(".", ",")
                            G_PODATAK_25 = G_PODATAK_25.Replace(".", ",")
                            G_PODATAK_26 = G_PODATAK_26.Replace(".", ",")
                            G_PODATAK_27 = G_PODATAK_27.Replace(".", ",")
                            G_PODATAK_28 = G_PODATAK_28.Replace(".", ",")
                            G_PODATAK_29 = G_PODATAK_29.Replace(".", ",")
                            G_PODATAK_30 = G_PODATAK_30.Replace(".", ",")
                        End If
                        ' Entry 2 selects the behaviour. Both values allow rotating, and only
                        ' "TEKST RO" also lays out the inner texts again. Any other value goes
                        ' straight to the commit with nothing changed.
                        If G_PODATAK_2 = "REVIZIJSKO OKNO" Or G_PODATAK_2 = "TEKST RO" Then
                            ' identifikator1 is set to 0 before the drag. After Drag returns, a
                            ' value of 0 restores the saved rotation and a value of 1 keeps the
                            ' new one.
                            identifikator1 = 0
                            Dim drager As New rotateBlockJig(blkref)
                            Dim Editor1 As Editor = document.Editor
                            ' Drag does not return until the user ends the jig. The jig was given
                            ' blkref itself, so its Rotation may already differ from blkref_temp
                            ' at this point.
                            Editor1.Drag(drager)
                            If identifikator1 = 0 Then
                                blkref.Rotation = blkref_temp
                            End If
                            If identifikator1 = 1 Then
                                ' Only the label block lays out its texts again, and it uses the
                                ' rotation that the drag left on blkref.
                                If G_PODATAK_2 = "TEKST RO" Then
                                    PROMENA = 1
                                    ' The collection holds only this block's id, so the loop runs
                                    ' once and reopens the same reference through the transaction.
                                    Dim ids = New ObjectIdCollection()
                                    ids.Add(blkref.ObjectId)
                                    For Each keyId In ids
                                        Dim ent_ As Entity = trans.GetObject(keyId, OpenMode.ForWrite)
                                        If TypeOf ent_ Is BlockReference Then
                                            Dim bref_ As BlockReference = ent_
                                            ' The block definition is opened for write and its
                                            ' entities are edited in place. Every reference to
                                            ' this definition therefore shows the new text layout,
                                            ' not just the picked one.
                                            Dim btr_ As BlockTableRecord = trans.GetObject(bref_.BlockTableRecord, OpenMode.ForWrite)
                                            ' The block is drawn in its unit (entry 9): metres, or 100 per metre.
                                            Dim faktor1 As Integer = If(G_PODATAK_9 = "m", 1, 100)
                                            ' Each entity of the definition is visited, but only
                                            ' DBText that carries IME or STAC XData is changed.
                                            ' IME is checked first, so text that carries both is
                                            ' handled as IME text.
                                            For Each nodeId_ As ObjectId In btr_
                                                Dim ent_bteksta As Entity = trans.GetObject(nodeId_, OpenMode.ForWrite)
                                                ' The RegAppTable is opened again for each entity.
                                                ' IME and STAC are registered if they are missing,
                                                ' so that the XData lookups below can run.
                                                Dim rat_bteksta As RegAppTable = trans.GetObject(db.RegAppTableId, OpenMode.ForRead)
                                                ' Ako u tabeli nema imena aplikacije pravi ga 
                                                If Not rat_bteksta.Has("IME") Then
                                                    rat_bteksta.UpgradeOpen()
                                                    Dim ratr_ As New RegAppTableRecord()
                                                    ratr_.Name = "IME"
                                                    rat_bteksta.Add(ratr_)
                                                    trans.AddNewlyCreatedDBObject(ratr_, True)
                                                End If
                                                ' Dohvata vrednosti iz XData rekorda sa DWG-a
                                                Dim rb_bteksta As ResultBuffer
                                                rb_bteksta = ent_bteksta.GetXDataForApplication("IME")
                                                ' Popunjava podatke na osnovu podataka sa DWG-a
                                                If rb_bteksta Is Nothing Then
                                                    If Not rat_bteksta.Has("STAC") Then
                                                        rat_bteksta.UpgradeOpen()
                                                        Dim ratr_stac As New RegAppTableRecord()
                                                        ratr_stac.Name = "STAC"
                                                        rat_bteksta.Add(ratr_stac)
                                                        trans.AddNewlyCreatedDBObject(ratr_stac, True)
                                                    End If
                                                    ' Dohvata vrednosti iz XData rekorda sa DWG-a
                                                    rb_bteksta = ent_bteksta.GetXDataForApplication("STAC")
                                                    ' The empty Then branch means an entity with neither
                                                    ' IME nor STAC XData is skipped.
                                                    If rb_bteksta Is Nothing Then
                                                    Else
                                                        If TypeOf ent_bteksta Is DBText Then
                                                            Dim bteksta As DBText = ent_bteksta
                                                            ' Both bounds are strict, so a rotation of exactly 0
                                                            ' or exactly kut180 takes the Else branch.
                                                            If blkref.Rotation > 0.00 And blkref.Rotation < kut180 Then
                                                                bteksta.Rotation = kut90 + kut180
                                                                bteksta.HorizontalMode = TextHorizontalMode.TextLeft
                                                                bteksta.VerticalMode = TextVerticalMode.TextVerticalMid
                                                                ' The alignment point is in the block definition's
                                                                ' own coordinates. The STAC text is put 0.3 left of
                                                                ' the origin when left-justified and 0.3 right when
                                                                ' right-justified, both at a height of 2.3, times faktor1.
                                                                bteksta.AlignmentPoint = New Point3d(-0.3 * faktor1, 2.3 * faktor1, 0.0)
                                                            Else
                                                                ' In the Else branch the text is turned by kut90 and
                                                                ' right-justified, mirroring the left-justified case
                                                                ' above.
                                                                bteksta.Rotation = kut90
                                                                bteksta.HorizontalMode = TextHorizontalMode.TextRight
                                                                bteksta.VerticalMode = TextVerticalMode.TextVerticalMid
                                                                ' Worked example with faktor1 = 100, when entry 9 is
                                                                ' not "m": the alignment point is (30, 230, 0). When
                                                                ' entry 9 is "m" it is (0.3, 2.3, 0).
                                                                bteksta.AlignmentPoint = New Point3d(0.3 * faktor1, 2.3 * faktor1, 0.0)
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    ' IME text: when ESS_I_OKNA is 0 the text is centred
                                                    ' and keeps its current alignment point. Any other
                                                    ' value justifies it to one side, offset 0.3·faktor1
                                                    ' sideways at a height of 2.3·faktor1.
                                                    If TypeOf ent_bteksta Is DBText Then
                                                        Dim bteksta As DBText = ent_bteksta
                                                        If blkref.Rotation > 0.00 And blkref.Rotation < kut180 Then
                                                            If ESS_I_OKNA = 0 Then
                                                                bteksta.Rotation = kut90 + kut180
                                                                bteksta.HorizontalMode = TextHorizontalMode.TextCenter
                                                                bteksta.VerticalMode = TextVerticalMode.TextVerticalMid
                                                            Else
                                                                bteksta.Rotation = kut90 + kut180
                                                                bteksta.HorizontalMode = TextHorizontalMode.TextLeft
                                                                bteksta.VerticalMode = TextVerticalMode.TextVerticalMid
                                                                ' Here the left-justified text is placed at +0.3,
                                                                ' and in the Else branch below the right-justified
                                                                ' text is placed at −0.3. This is the reverse of the
                                                                ' STAC text above.
                                                                bteksta.AlignmentPoint = New Point3d(0.3 * faktor1, 2.3 * faktor1, 0.0)
                                                            End If
                                                        Else
                                                            If ESS_I_OKNA = 0 Then
                                                                bteksta.Rotation = kut90
                                                                bteksta.HorizontalMode = TextHorizontalMode.TextCenter
                                                                bteksta.VerticalMode = TextVerticalMode.TextVerticalMid
                                                            Else
                                                                bteksta.Rotation = kut90
                                                                bteksta.HorizontalMode = TextHorizontalMode.TextRight
                                                                bteksta.VerticalMode = TextVerticalMode.TextVerticalMid
                                                                bteksta.AlignmentPoint = New Point3d(-0.3 * faktor1, 2.3 * faktor1, 0.0)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                                ' Marks the picked reference's graphics as modified
                                                ' so that the changed texts are redrawn. It is
                                                ' called once for each entity of the definition,
                                                ' including entities that were not changed.
                                                bref_.RecordGraphicsModified(True)
                                            Next
                                        End If
                                    Next
                                End If
                            Else

                            End If
                        End If
                        ' The commit keeps the new or restored rotation, the text edits and any
                        ' newly registered application names. The Using block then disposes the
                        ' transaction again.
                        rat.Dispose()
                        trans.Commit()
                        trans.Dispose()
                    End If
                End Using
                ' Regen runs only after texts inside a definition were edited. It runs once the
                ' transaction has closed, so the drawing shows the committed definition.
                If PROMENA = 1 Then
                    Application.DocumentManager.MdiActiveDocument.Editor.Regen()
                End If
            ' A cancelled pick ends the command with nothing changed.
            Case PromptStatus.Cancel

            Case PromptStatus.Error
                Exit Sub
        End Select
    End Sub
End Module
