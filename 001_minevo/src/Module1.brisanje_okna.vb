Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Module Module1

    ''' <summary>
    ''' Deletes the picked ESScad object and the labels tied to it. Pipe labels and shaft label
    ''' texts are erased directly. A pipe drawn on its channel layer also takes its "TEKST
    ''' CIJEVI" labels with it. An inspection shaft ("REVIZIJSKO OKNO") is moved onto the
    ''' previous shaft's position, and chainages down the channel are rewritten. Pipes ending on
    ''' it are pulled to the previous shaft and relabelled, and pipes starting on it are erased.
    ''' Finally the shaft is erased and the longitudinal profiles of its channel are redrawn.
    ''' Every change goes through one outer transaction, so an early Exit Sub that disposes it
    ''' without Commit leaves the drawing as it was.
    ''' </summary>
    Sub brisanje_okna()
        ' Declared as Integer and set by the Select Case below, so it always holds 1 or 100 and is
        ' never zero where 1 / br_m is evaluated. The shaft branch assigns it again from the
        ' shaft's own unit before its first distance, tolerance or label size is computed, so
        ' every figure drawn or written there follows that unit.
        Dim br_m As Integer
        ' Scale factor for drawing units: 1 when units are metres, 100 otherwise. Lengths in
        ' metres are multiplied by it, and drawing distances divided by it.
        Select Case ESS_SIT
            ' Only the value "m" selects this case. Any other content of ESS_SIT lands in Case
            ' Else and gives 100.
            Case "m" : br_m = 1
            Case Else : br_m = 100
        End Select
        ' acCurDb and acDb below come from the same MdiActiveDocument within one call, so they are
        ' one Database with one transaction manager. Transactions started later through acCurDb
        ' therefore nest inside acTrans, which is started through acDb.
        Dim acDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        ' A second reference to the same active document. Its Editor runs the pick prompt, and its
        ' Database is the one the outer transaction is started on.
        Dim acDocEd As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acDb As Database = acDocEd.Database
        ' vbLf starts the prompt on a new command-line row. The options are completed below with a
        ' reject message and three allowed classes before GetEntity runs.
        Dim peo As New PromptEntityOptions(vbLf & "Oznacite ESScad objekat:")
        ' This Editor is used only for the pick. The later SelectAll calls fetch the editor of
        ' MdiActiveDocument again, which is the same document here.
        Dim acEd As Editor = acDocEd.Editor

        ' Receives the identifier of a pipe erased because it started on the deleted shaft.
        Dim plotka_b0 As String = ""

        ' Holds XData slots 1 to 30 of the object being read. These are reused for every
        ' entity read below, so each read overwrites them.
        Dim jebox_0 As String = "0"
        ' Each read loop below assigns only the slots its buffer reaches. The first read leaves
        ' unreached slots at "0". A later read of a shorter buffer leaves the previous entity's
        ' values in them instead, because these variables are not reset between entities.
        Dim jebox_1 As String = "0"
        Dim jebox_2 As String = "0"
        Dim jebox_3 As String = "0"
        Dim jebox_4 As String = "0"
        Dim jebox_5 As String = "0"
        Dim jebox_6 As String = "0"
        Dim jebox_7 As String = "0"
        Dim jebox_8 As String = "0"
        Dim jebox_9 As String = "0"
        ' Slots that matter further down: jebox_0 is compared as an identifier between objects,
        ' and jebox_1 is tested against fixed kind markers. jebox_2 is the label kind, jebox_4 and
        ' jebox_7 are printed in the DN and slope labels, and jebox_10, jebox_11 and jebox_16 are
        ' copied to outside fields. jebox_17 is the unit and jebox_21 the channel list or "#".
        Dim jebox_10 As String = "0"
        Dim jebox_11 As String = "0"
        Dim jebox_12 As String = "0"
        Dim jebox_13 As String = "0"
        Dim jebox_14 As String = "0"
        Dim jebox_15 As String = "0"
        Dim jebox_16 As String = "0"
        Dim jebox_17 As String = "0"
        Dim jebox_18 As String = "0"
        Dim jebox_19 As String = "0"
        Dim jebox_20 As String = "0"
        Dim jebox_21 As String = "0"
        Dim jebox_22 As String = "0"
        Dim jebox_23 As String = "0"
        Dim jebox_24 As String = "0"
        Dim jebox_25 As String = "0"
        Dim jebox_26 As String = "0"
        Dim jebox_27 As String = "0"
        Dim jebox_28 As String = "0"
        Dim jebox_29 As String = "0"

        ' Same slot layout, used while scanning pipe labels so that the pipe's own values in
        ' jebox_* stay intact.
        Dim jebox_0_tekst_y1 As String = "0"
        ' Filled for each label read in the pipe-line branch. Only slots 0 and 1 are then
        ' compared, against the pipe's jebox_0 and the "TEKST CIJEVI" marker.
        Dim jebox_1_tekst_y1 As String = "0"
        Dim jebox_2_tekst_y1 As String = "0"
        Dim jebox_3_tekst_y1 As String = "0"
        Dim jebox_4_tekst_y1 As String = "0"
        Dim jebox_5_tekst_y1 As String = "0"
        Dim jebox_6_tekst_y1 As String = "0"
        Dim jebox_7_tekst_y1 As String = "0"
        Dim jebox_8_tekst_y1 As String = "0"
        Dim jebox_9_tekst_y1 As String = "0"
        Dim jebox_10_tekst_y1 As String = "0"
        Dim jebox_11_tekst_y1 As String = "0"
        Dim jebox_12_tekst_y1 As String = "0"
        Dim jebox_13_tekst_y1 As String = "0"
        Dim jebox_14_tekst_y1 As String = "0"
        Dim jebox_15_tekst_y1 As String = "0"
        Dim jebox_16_tekst_y1 As String = "0"
        Dim jebox_17_tekst_y1 As String = "0"
        Dim jebox_18_tekst_y1 As String = "0"
        Dim jebox_19_tekst_y1 As String = "0"
        Dim jebox_20_tekst_y1 As String = "0"
        Dim jebox_21_tekst_y1 As String = "0"
        Dim jebox_22_tekst_y1 As String = "0"
        Dim jebox_23_tekst_y1 As String = "0"
        Dim jebox_24_tekst_y1 As String = "0"
        Dim jebox_25_tekst_y1 As String = "0"
        Dim jebox_26_tekst_y1 As String = "0"
        Dim jebox_27_tekst_y1 As String = "0"
        Dim jebox_28_tekst_y1 As String = "0"
        Dim jebox_29_tekst_y1 As String = "0"

        ' Shaft values kept after the first read, because jebox_* is reused later.
        Dim kanali_okna As String = "0"
        ' Holds the shaft's slot-1 value. The chainage walk starts from it, brisanje_TEKST_RO and
        ' the second identifier removal take it, and ESSULT15 receives it after the block is
        ' erased.
        Dim oib_okna As String = "0"
        ' Holds the shaft's slot 18. It decides br_m for the rest of the shaft branch and is
        ' passed to every helper that rewrites or removes shaft chainage labels.
        Dim jedinica_mjere As String = "0"

        ' In this API, AddAllowedClass expects SetRejectMessage to have been called first, so
        ' these calls must keep this order. The trailing vbCrLf ends the reject message line, so
        ' the prompt repeats on a fresh row.
        peo.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        ' True asks for an exact class match, so subclasses of these types are rejected at the
        ' prompt.
        peo.AddAllowedClass(GetType(BlockReference), True)
        ' The three TypeOf tests below match these same three classes. An entity can be only one
        ' of them, so each pick enters at most one branch.
        peo.AddAllowedClass(GetType(Line), True)
        peo.AddAllowedClass(GetType(DBText), True)
        ' per is held as Object, so Status and ObjectId are bound late at run time. This
        ' relies on Option Strict Off.
        Dim per As Object = acEd.GetEntity(peo)
        ' Also held as Object. Select Case compares it with the PromptStatus values at run time,
        ' and the conversion is resolved late because Option Strict is Off.
        Dim per_status As Object = per.status

        ' Only OK does any work. Cancel and Error return at once, and any other status falls
        ' through with nothing changed.
        Select Case per_status
            Case PromptStatus.OK
                ' Every Exit Sub inside this block leaves through End Using, which disposes
                ' acTrans even where no explicit Dispose runs. Without a Commit, all changes made
                ' in it are rolled back. The Regen after End Using runs only when the block is
                ' left normally, not on an Exit Sub.
                Using acTrans As Transaction = acDb.TransactionManager.StartTransaction()
                    ' ObjectId.GetObject opens through the top transaction, so it must come
                    ' after StartTransaction. The object is opened for write because every
                    ' branch may erase it.
                    Dim ent As Entity = per.objectid.getobject(OpenMode.ForWrite)

                    '---------------------------------------------------------------- tekst
                    If TypeOf ent Is DBText Then
                        ' Narrowing assignment from Entity. The TypeOf test on the line above
                        ' makes sure the object is a DBText, and it compiles because Option Strict
                        ' is Off.
                        Dim tekst_u As DBText = ent
                        ' Makes sure the "ESScad" application name is registered. Writing
                        ' XData under an unregistered name fails, and labels written later in
                        ' this command use it.
                        Dim acRegAppTbl As RegAppTable = acTrans.GetObject(acDb.RegAppTableId, OpenMode.ForRead)
                        If Not acRegAppTbl.Has("ESScad") Then
                            ' The table was opened for read, so UpgradeOpen switches it to write
                            ' before Add. The new record is handed to acTrans, so if the command
                            ' later ends without Commit, this registration is rolled back with
                            ' everything else.
                            acRegAppTbl.UpgradeOpen()
                            Dim acRegAppTblRec As New RegAppTableRecord
                            acRegAppTblRec.Name = "ESScad"
                            acRegAppTbl.Add(acRegAppTblRec)
                            acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                        End If
                        ' Counts entries of the buffer. It starts at 0, so the first entry, the
                        ' application name, matches no test and the data begins at count 1.
                        Dim pr_brojac As Integer = 0
                        Dim acReSulTG As ResultBuffer = ent.GetXDataForApplication("ESScad")
                        ' An entity without ESScad XData is not an ESScad object. Disposing
                        ' without Commit leaves it untouched.
                        If acReSulTG Is Nothing Then
                            acTrans.Dispose()
                            Exit Sub
                        End If
                        ' Index 0 of the buffer is the application name, so counting starts at
                        ' 0 and entry 1 lands in jebox_0. Entries past index 30 are ignored.
                        ' Slots the buffer does not reach keep "0".
                        For Each acTv As TypedValue In acReSulTG
                            ' Worked example: a buffer of application name, "P12", "CIJEV" and
                            ' "DN" puts "P12" in jebox_0, "CIJEV" in jebox_1 and "DN" in jebox_2.
                            ' Value.ToString turns numbers into text in the current culture, so a
                            ' stored 0.5 reads "0.5" or "0,5". The rewrite below makes text stored
                            ' with the other separator match.
                            If pr_brojac = 1 Then jebox_0 = acTv.Value.ToString    'oznaka kanala
                            If pr_brojac = 2 Then jebox_1 = acTv.Value.ToString    'naziv iz padajuceg izbornika
                            If pr_brojac = 3 Then jebox_2 = acTv.Value.ToString    'tip objekta
                            If pr_brojac = 4 Then jebox_3 = acTv.Value.ToString    'naziv objekta
                            If pr_brojac = 5 Then jebox_4 = acTv.Value.ToString
                            If pr_brojac = 6 Then jebox_5 = acTv.Value.ToString
                            If pr_brojac = 7 Then jebox_6 = acTv.Value.ToString
                            If pr_brojac = 8 Then jebox_7 = acTv.Value.ToString
                            If pr_brojac = 9 Then jebox_8 = acTv.Value.ToString
                            If pr_brojac = 10 Then jebox_9 = acTv.Value.ToString
                            If pr_brojac = 11 Then jebox_10 = acTv.Value.ToString
                            If pr_brojac = 12 Then jebox_11 = acTv.Value.ToString
                            If pr_brojac = 13 Then jebox_12 = acTv.Value.ToString
                            If pr_brojac = 14 Then jebox_13 = acTv.Value.ToString
                            If pr_brojac = 15 Then jebox_14 = acTv.Value.ToString
                            If pr_brojac = 16 Then jebox_15 = acTv.Value.ToString
                            If pr_brojac = 17 Then jebox_16 = acTv.Value.ToString
                            If pr_brojac = 18 Then jebox_17 = acTv.Value.ToString
                            If pr_brojac = 19 Then jebox_18 = acTv.Value.ToString
                            If pr_brojac = 20 Then jebox_19 = acTv.Value.ToString
                            If pr_brojac = 21 Then jebox_20 = acTv.Value.ToString
                            If pr_brojac = 22 Then jebox_21 = acTv.Value.ToString
                            If pr_brojac = 23 Then jebox_22 = acTv.Value.ToString
                            If pr_brojac = 24 Then jebox_23 = acTv.Value.ToString
                            If pr_brojac = 25 Then jebox_24 = acTv.Value.ToString
                            If pr_brojac = 26 Then jebox_25 = acTv.Value.ToString
                            If pr_brojac = 27 Then jebox_26 = acTv.Value.ToString
                            If pr_brojac = 28 Then jebox_27 = acTv.Value.ToString
                            If pr_brojac = 29 Then jebox_28 = acTv.Value.ToString
                            If pr_brojac = 30 Then jebox_29 = acTv.Value.ToString
                            ' The increment follows all thirty tests, so each entry is compared
                            ' once, against its own index. Entries past index 30 still advance the
                            ' counter but match nothing.
                            pr_brojac = pr_brojac + 1
                        Next
                        ' Detects the current culture's decimal separator: 0.6.ToString gives
                        ' "0.6" or "0,6", so its second character is the separator. Stored
                        ' values are then rewritten to use that separator, so CDbl and Format
                        ' in this culture read them correctly.
                        Dim prprkt_pquur As Double = 0.6
                        If Mid(prprkt_pquur.ToString, 2, 1) = "." Then
                            ' The rewrite starts at jebox_1, so jebox_0 keeps its characters as
                            ' stored. The marker strings compared further down contain neither a
                            ' dot nor a comma, so the rewrite never changes whether they match.
                            jebox_1 = jebox_1.Replace(",", ".")
                            jebox_2 = jebox_2.Replace(",", ".")
                            jebox_3 = jebox_3.Replace(",", ".")
                            jebox_4 = jebox_4.Replace(",", ".")
                            jebox_5 = jebox_5.Replace(",", ".")
                            jebox_6 = jebox_6.Replace(",", ".")
                            jebox_7 = jebox_7.Replace(",", ".")
                            jebox_8 = jebox_8.Replace(",", ".")
                            jebox_9 = jebox_9.Replace(",", ".")
                            jebox_10 = jebox_10.Replace(",", ".")
                            jebox_11 = jebox_11.Replace(",", ".")
                            jebox_12 = jebox_12.Replace(",", ".")
                            jebox_13 = jebox_13.Replace(",", ".")
                            jebox_14 = jebox_14.Replace(",", ".")
                            jebox_15 = jebox_15.Replace(",", ".")
                            jebox_16 = jebox_16.Replace(",", ".")
                            jebox_17 = jebox_17.Replace(",", ".")
                            jebox_18 = jebox_18.Replace(",", ".")
                            jebox_19 = jebox_19.Replace(",", ".")
                            jebox_20 = jebox_20.Replace(",", ".")
                            jebox_21 = jebox_21.Replace(",", ".")
                            jebox_22 = jebox_22.Replace(",", ".")
                            jebox_23 = jebox_23.Replace(",", ".")
                            jebox_24 = jebox_24.Replace(",", ".")
                            jebox_25 = jebox_25.Replace(",", ".")
                            jebox_26 = jebox_26.Replace(",", ".")
                            jebox_27 = jebox_27.Replace(",", ".")
                            jebox_28 = jebox_28.Replace(",", ".")
                            jebox_29 = jebox_29.Replace(",", ".")
                        End If
                        ' For a comma culture, dots become commas; "1.25" turns into "1,25".
                        If Mid(prprkt_pquur.ToString, 2, 1) = "," Then
                            ' When the culture's separator is neither character, both blocks are
                            ' skipped and every slot keeps its stored text.
                            jebox_1 = jebox_1.Replace(".", ",")
                            jebox_2 = jebox_2.Replace(".", ",")
                            jebox_3 = jebox_3.Replace(".", ",")
                            jebox_4 = jebox_4.Replace(".", ",")
                            jebox_5 = jebox_5.Replace(".", ",")
                            jebox_6 = jebox_6.Replace(".", ",")
                            jebox_7 = jebox_7.Replace(".", ",")
                            jebox_8 = jebox_8.Replace(".", ",")
                            jebox_9 = jebox_9.Replace(".", ",")
                            jebox_10 = jebox_10.Replace(".", ",")
                            jebox_11 = jebox_11.Replace(".", ",")
                            jebox_12 = jebox_12.Replace(".", ",")
                            jebox_13 = jebox_13.Replace(".", ",")
                            jebox_14 = jebox_14.Replace(".", ",")
                            jebox_15 = jebox_15.Replace(".", ",")
                            jebox_16 = jebox_16.Replace(".", ",")
                            jebox_17 = jebox_17.Replace(".", ",")
                            jebox_18 = jebox_18.Replace(".", ",")
                            jebox_19 = jebox_19.Replace(".", ",")
                            jebox_20 = jebox_20.Replace(".", ",")
                            jebox_21 = jebox_21.Replace(".", ",")
                            jebox_22 = jebox_22.Replace(".", ",")
                            jebox_23 = jebox_23.Replace(".", ",")
                            jebox_24 = jebox_24.Replace(".", ",")
                            jebox_25 = jebox_25.Replace(".", ",")
                            jebox_26 = jebox_26.Replace(".", ",")
                            jebox_27 = jebox_27.Replace(".", ",")
                            jebox_28 = jebox_28.Replace(".", ",")
                            jebox_29 = jebox_29.Replace(".", ",")
                        End If

                        ' Pipe and shaft label texts carry no further links and are erased on
                        ' their own.
                        If jebox_1 = "TEKST CIJEVI" Then
                            ' Erase only marks the text, and the Commit that follows makes it
                            ' final. This path returns before End Using, so no Regen runs after a
                            ' label deletion.
                            ent.Erase()
                            acTrans.Commit()
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        ' Reached only when the first test failed, since each match exits. The
                        ' three tests therefore act as one choice among three label kinds.
                        If jebox_1 = "TEKST RO1 TEKST1" Then
                            ent.Erase()
                            acTrans.Commit()
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        ' A text whose kind matches none of the three tests leaves this block and
                        ' fails the Line and block tests. It then reaches the outer Commit with
                        ' nothing changed, and the drawing is regenerated.
                        If jebox_1 = "TEKST RO1 TEKST2" Then
                            ent.Erase()
                            acTrans.Commit()
                            acTrans.Dispose()
                            Exit Sub
                        End If
                    End If

                    '---------------------------------------------------------------- linija
                    If TypeOf ent Is Line Then
                        ' Kept for its layer, which decides both the shaft-label case and the name
                        ' of the pipe label layer below.
                        Dim line_u As Line = ent
                        Dim acRegAppTbl As RegAppTable = acTrans.GetObject(acDb.RegAppTableId, OpenMode.ForRead)
                        If Not acRegAppTbl.Has("ESScad") Then
                            acRegAppTbl.UpgradeOpen()
                            Dim acRegAppTblRec As New RegAppTableRecord
                            acRegAppTblRec.Name = "ESScad"
                            acRegAppTbl.Add(acRegAppTblRec)
                            acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                        End If
                        Dim pr_brojac As Integer = 0
                        ' The same lookup as for texts. A line without ESScad XData is dropped
                        ' here before any slot is read, so jebox_* keeps its initial values.
                        Dim acReSulTG1 As ResultBuffer = ent.GetXDataForApplication("ESScad")
                        If acReSulTG1 Is Nothing Then
                            acTrans.Dispose()
                            Exit Sub
                        End If
                        ' Same slot layout as for texts: entry n of the buffer goes to
                        ' jebox_(n-1).
                        For Each acTv As TypedValue In acReSulTG1
                            If pr_brojac = 1 Then jebox_0 = acTv.Value.ToString    'oznaka kanala
                            If pr_brojac = 2 Then jebox_1 = acTv.Value.ToString    'naziv iz padajuceg izbornika
                            If pr_brojac = 3 Then jebox_2 = acTv.Value.ToString    'tip objekta
                            If pr_brojac = 4 Then jebox_3 = acTv.Value.ToString    'naziv objekta
                            If pr_brojac = 5 Then jebox_4 = acTv.Value.ToString
                            If pr_brojac = 6 Then jebox_5 = acTv.Value.ToString
                            If pr_brojac = 7 Then jebox_6 = acTv.Value.ToString
                            If pr_brojac = 8 Then jebox_7 = acTv.Value.ToString
                            If pr_brojac = 9 Then jebox_8 = acTv.Value.ToString
                            If pr_brojac = 10 Then jebox_9 = acTv.Value.ToString
                            If pr_brojac = 11 Then jebox_10 = acTv.Value.ToString
                            If pr_brojac = 12 Then jebox_11 = acTv.Value.ToString
                            If pr_brojac = 13 Then jebox_12 = acTv.Value.ToString
                            If pr_brojac = 14 Then jebox_13 = acTv.Value.ToString
                            If pr_brojac = 15 Then jebox_14 = acTv.Value.ToString
                            If pr_brojac = 16 Then jebox_15 = acTv.Value.ToString
                            If pr_brojac = 17 Then jebox_16 = acTv.Value.ToString
                            If pr_brojac = 18 Then jebox_17 = acTv.Value.ToString
                            If pr_brojac = 19 Then jebox_18 = acTv.Value.ToString
                            If pr_brojac = 20 Then jebox_19 = acTv.Value.ToString
                            If pr_brojac = 21 Then jebox_20 = acTv.Value.ToString
                            If pr_brojac = 22 Then jebox_21 = acTv.Value.ToString
                            If pr_brojac = 23 Then jebox_22 = acTv.Value.ToString
                            If pr_brojac = 24 Then jebox_23 = acTv.Value.ToString
                            If pr_brojac = 25 Then jebox_24 = acTv.Value.ToString
                            If pr_brojac = 26 Then jebox_25 = acTv.Value.ToString
                            If pr_brojac = 27 Then jebox_26 = acTv.Value.ToString
                            If pr_brojac = 28 Then jebox_27 = acTv.Value.ToString
                            If pr_brojac = 29 Then jebox_28 = acTv.Value.ToString
                            If pr_brojac = 30 Then jebox_29 = acTv.Value.ToString
                            pr_brojac = pr_brojac + 1
                        Next
                        ' Each branch declares its own probe variable, because a declaration
                        ' inside an If block is scoped to that block. The rewrite itself is the
                        ' same as in the text branch.
                        Dim prprkt_pquur As Double = 0.6
                        If Mid(prprkt_pquur.ToString, 2, 1) = "." Then
                            jebox_1 = jebox_1.Replace(",", ".")
                            jebox_2 = jebox_2.Replace(",", ".")
                            jebox_3 = jebox_3.Replace(",", ".")
                            jebox_4 = jebox_4.Replace(",", ".")
                            jebox_5 = jebox_5.Replace(",", ".")
                            jebox_6 = jebox_6.Replace(",", ".")
                            jebox_7 = jebox_7.Replace(",", ".")
                            jebox_8 = jebox_8.Replace(",", ".")
                            jebox_9 = jebox_9.Replace(",", ".")
                            jebox_10 = jebox_10.Replace(",", ".")
                            jebox_11 = jebox_11.Replace(",", ".")
                            jebox_12 = jebox_12.Replace(",", ".")
                            jebox_13 = jebox_13.Replace(",", ".")
                            jebox_14 = jebox_14.Replace(",", ".")
                            jebox_15 = jebox_15.Replace(",", ".")
                            jebox_16 = jebox_16.Replace(",", ".")
                            jebox_17 = jebox_17.Replace(",", ".")
                            jebox_18 = jebox_18.Replace(",", ".")
                            jebox_19 = jebox_19.Replace(",", ".")
                            jebox_20 = jebox_20.Replace(",", ".")
                            jebox_21 = jebox_21.Replace(",", ".")
                            jebox_22 = jebox_22.Replace(",", ".")
                            jebox_23 = jebox_23.Replace(",", ".")
                            jebox_24 = jebox_24.Replace(",", ".")
                            jebox_25 = jebox_25.Replace(",", ".")
                            jebox_26 = jebox_26.Replace(",", ".")
                            jebox_27 = jebox_27.Replace(",", ".")
                            jebox_28 = jebox_28.Replace(",", ".")
                            jebox_29 = jebox_29.Replace(",", ".")
                        End If
                        If Mid(prprkt_pquur.ToString, 2, 1) = "," Then
                            jebox_1 = jebox_1.Replace(".", ",")
                            jebox_2 = jebox_2.Replace(".", ",")
                            jebox_3 = jebox_3.Replace(".", ",")
                            jebox_4 = jebox_4.Replace(".", ",")
                            jebox_5 = jebox_5.Replace(".", ",")
                            jebox_6 = jebox_6.Replace(".", ",")
                            jebox_7 = jebox_7.Replace(".", ",")
                            jebox_8 = jebox_8.Replace(".", ",")
                            jebox_9 = jebox_9.Replace(".", ",")
                            jebox_10 = jebox_10.Replace(".", ",")
                            jebox_11 = jebox_11.Replace(".", ",")
                            jebox_12 = jebox_12.Replace(".", ",")
                            jebox_13 = jebox_13.Replace(".", ",")
                            jebox_14 = jebox_14.Replace(".", ",")
                            jebox_15 = jebox_15.Replace(".", ",")
                            jebox_16 = jebox_16.Replace(".", ",")
                            jebox_17 = jebox_17.Replace(".", ",")
                            jebox_18 = jebox_18.Replace(".", ",")
                            jebox_19 = jebox_19.Replace(".", ",")
                            jebox_20 = jebox_20.Replace(".", ",")
                            jebox_21 = jebox_21.Replace(".", ",")
                            jebox_22 = jebox_22.Replace(".", ",")
                            jebox_23 = jebox_23.Replace(".", ",")
                            jebox_24 = jebox_24.Replace(".", ",")
                            jebox_25 = jebox_25.Replace(".", ",")
                            jebox_26 = jebox_26.Replace(".", ",")
                            jebox_27 = jebox_27.Replace(".", ",")
                            jebox_28 = jebox_28.Replace(".", ",")
                            jebox_29 = jebox_29.Replace(".", ",")
                        End If

                        ' Pipe marker lines are created further down with "TEKST CIJEVI" in slot
                        ' 2. Picking one of those lines therefore erases just that line and leaves
                        ' the pipe and its other labels in place.
                        If jebox_1 = "TEKST CIJEVI" Then
                            ent.Erase()
                            acTrans.Commit()
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        ' The length check keeps Left from getting a negative count. The last
                        ' six characters of the layer name are dropped to get the layer handed
                        ' to BRISI_TEKST_RO1.
                        If line_u.Layer.Length > 10 Then
                            ' Or evaluates both comparisons. This path erases nothing itself: it
                            ' passes the line's slot-1 value and the shortened layer to
                            ' BRISI_TEKST_RO1, then commits. For a layer name of 16 characters,
                            ' Left keeps the first 10.
                            If jebox_1 = "TEKST RO1 LINIJA1" Or jebox_1 = "TEKST RO1 LINIJA2" Then
                                crtanje_uzduznog_module.BRISI_TEKST_RO1(jebox_0, Left(line_u.Layer, line_u.Layer.Length - 6))
                                acTrans.Commit()
                                acTrans.Dispose()
                                Exit Sub
                            End If
                        End If

                        ' A pipe line whose slot 22 holds "#". Its labels are on the layer
                        ' named after the pipe's layer with "_T_CIJEVI" appended, and are
                        ' matched by identifier.
                        If jebox_1 = "CIJEV" And jebox_21 = "#" Then
                            ' A pipe whose slot 22 holds anything other than "#" skips this block
                            ' and reaches the outer Commit with nothing changed. Lines of any
                            ' other kind end the same way.
                            Dim cijev_ids As New ObjectIdCollection
                            ' The bound 5 gives six entries, indices 0 to 5, one per SetValue call
                            ' below.
                            Dim filter_cijevi(5) As TypedValue
                            ' The -4 "<or" / "or>" pair makes the filter accept lines or
                            ' texts. They must also carry ESScad XData and lie on the label
                            ' layer.
                            filter_cijevi.SetValue(New TypedValue(-4, "<or"), 0)
                            filter_cijevi.SetValue(New TypedValue(0, "Line,"), 1)
                            filter_cijevi.SetValue(New TypedValue(0, "Text,"), 2)
                            filter_cijevi.SetValue(New TypedValue(-4, "or>"), 3)
                            filter_cijevi.SetValue(New TypedValue(1001, "ESScad"), 4)
                            ' Group code 8 matches the layer name exactly. For a pipe on a layer
                            ' named "K1", the labels are sought on "K1_T_CIJEVI".
                            filter_cijevi.SetValue(New TypedValue(8, line_u.Layer & "_T_CIJEVI"), 5)
                            Dim filList7 As New SelectionFilter(filter_cijevi)
                            Dim acEdit_t4 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            ' SelectAll scans the whole drawing without prompting. Any status
                            ' other than OK skips the label loop, but the pipe itself is still
                            ' erased below.
                            Dim result7 As PromptSelectionResult = acEdit_t4.SelectAll(filList7)

                            If result7.Status = PromptStatus.OK Then
                                Dim selectedSS7 As SelectionSet = result7.Value
                                cijev_ids = New ObjectIdCollection(selectedSS7.GetObjectIds)

                                For Each item As Object In cijev_ids
                                    Dim pr_brojac1 As Integer = 0
                                    ' item is typed as Object, so its use as an ObjectId here is
                                    ' resolved at run time. The label is opened for write because
                                    ' it may be erased a few lines down.
                                    Dim pp As Entity = acTrans.GetObject(item, OpenMode.ForWrite)
                                    Dim acReSulTG361 As ResultBuffer = pp.GetXDataForApplication("ESScad")
                                    ' The filter asked for ESScad XData, so a miss here aborts
                                    ' the whole command and discards everything done in
                                    ' acTrans.
                                    If acReSulTG361 Is Nothing Then
                                        acTrans.Dispose()
                                        Exit Sub
                                    End If
                                    ' Same slot layout, read into the separate _tekst_y1 set
                                    ' so the pipe's identifier in jebox_0 survives for the
                                    ' comparison below.
                                    For Each acTv1 As TypedValue In acReSulTG361
                                        If pr_brojac1 = 1 Then jebox_0_tekst_y1 = acTv1.Value.ToString    'oznaka kanala
                                        If pr_brojac1 = 2 Then jebox_1_tekst_y1 = acTv1.Value.ToString    'naziv iz padajuceg izbornika
                                        If pr_brojac1 = 3 Then jebox_2_tekst_y1 = acTv1.Value.ToString    'tip objekta
                                        If pr_brojac1 = 4 Then jebox_3_tekst_y1 = acTv1.Value.ToString    'naziv objekta
                                        If pr_brojac1 = 5 Then jebox_4_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 6 Then jebox_5_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 7 Then jebox_6_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 8 Then jebox_7_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 9 Then jebox_8_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 10 Then jebox_9_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 11 Then jebox_10_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 12 Then jebox_11_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 13 Then jebox_12_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 14 Then jebox_13_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 15 Then jebox_14_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 16 Then jebox_15_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 17 Then jebox_16_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 18 Then jebox_17_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 19 Then jebox_18_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 20 Then jebox_19_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 21 Then jebox_20_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 22 Then jebox_21_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 23 Then jebox_22_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 24 Then jebox_23_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 25 Then jebox_24_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 26 Then jebox_25_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 27 Then jebox_26_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 28 Then jebox_27_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 29 Then jebox_28_tekst_y1 = acTv1.Value.ToString
                                        If pr_brojac1 = 30 Then jebox_29_tekst_y1 = acTv1.Value.ToString
                                        pr_brojac1 = pr_brojac1 + 1
                                    Next
                                    Dim prprkt_pquur1 As Double = 0.6
                                    ' Separator normalisation for the label values, including
                                    ' the identifier in slot 1.
                                    If Mid(prprkt_pquur1.ToString, 2, 1) = "." Then
                                        jebox_0_tekst_y1 = jebox_0_tekst_y1.Replace(",", ".")
                                        jebox_1_tekst_y1 = jebox_1_tekst_y1.Replace(",", ".")
                                        jebox_2_tekst_y1 = jebox_2_tekst_y1.Replace(",", ".")
                                        jebox_3_tekst_y1 = jebox_3_tekst_y1.Replace(",", ".")
                                        jebox_4_tekst_y1 = jebox_4_tekst_y1.Replace(",", ".")
                                        jebox_5_tekst_y1 = jebox_5_tekst_y1.Replace(",", ".")
                                        jebox_6_tekst_y1 = jebox_6_tekst_y1.Replace(",", ".")
                                        jebox_7_tekst_y1 = jebox_7_tekst_y1.Replace(",", ".")
                                        jebox_8_tekst_y1 = jebox_8_tekst_y1.Replace(",", ".")
                                        jebox_9_tekst_y1 = jebox_9_tekst_y1.Replace(",", ".")
                                        jebox_10_tekst_y1 = jebox_10_tekst_y1.Replace(",", ".")
                                        jebox_11_tekst_y1 = jebox_11_tekst_y1.Replace(",", ".")
                                        jebox_12_tekst_y1 = jebox_12_tekst_y1.Replace(",", ".")
                                        jebox_13_tekst_y1 = jebox_13_tekst_y1.Replace(",", ".")
                                        jebox_14_tekst_y1 = jebox_14_tekst_y1.Replace(",", ".")
                                        jebox_15_tekst_y1 = jebox_15_tekst_y1.Replace(",", ".")
                                        jebox_16_tekst_y1 = jebox_16_tekst_y1.Replace(",", ".")
                                        jebox_17_tekst_y1 = jebox_17_tekst_y1.Replace(",", ".")
                                        jebox_18_tekst_y1 = jebox_18_tekst_y1.Replace(",", ".")
                                        jebox_19_tekst_y1 = jebox_19_tekst_y1.Replace(",", ".")
                                        jebox_20_tekst_y1 = jebox_20_tekst_y1.Replace(",", ".")
                                        jebox_21_tekst_y1 = jebox_21_tekst_y1.Replace(",", ".")
                                        jebox_22_tekst_y1 = jebox_22_tekst_y1.Replace(",", ".")
                                        jebox_23_tekst_y1 = jebox_23_tekst_y1.Replace(",", ".")
                                        jebox_24_tekst_y1 = jebox_24_tekst_y1.Replace(",", ".")
                                        jebox_25_tekst_y1 = jebox_25_tekst_y1.Replace(",", ".")
                                        jebox_26_tekst_y1 = jebox_26_tekst_y1.Replace(",", ".")
                                        jebox_27_tekst_y1 = jebox_27_tekst_y1.Replace(",", ".")
                                        jebox_28_tekst_y1 = jebox_28_tekst_y1.Replace(",", ".")
                                        jebox_29_tekst_y1 = jebox_29_tekst_y1.Replace(",", ".")
                                    End If
                                    If Mid(prprkt_pquur1.ToString, 2, 1) = "," Then
                                        jebox_0_tekst_y1 = jebox_0_tekst_y1.Replace(".", ",")
                                        jebox_1_tekst_y1 = jebox_1_tekst_y1.Replace(".", ",")
                                        jebox_2_tekst_y1 = jebox_2_tekst_y1.Replace(".", ",")
                                        jebox_3_tekst_y1 = jebox_3_tekst_y1.Replace(".", ",")
                                        jebox_4_tekst_y1 = jebox_4_tekst_y1.Replace(".", ",")
                                        jebox_5_tekst_y1 = jebox_5_tekst_y1.Replace(".", ",")
                                        jebox_6_tekst_y1 = jebox_6_tekst_y1.Replace(".", ",")
                                        jebox_7_tekst_y1 = jebox_7_tekst_y1.Replace(".", ",")
                                        jebox_8_tekst_y1 = jebox_8_tekst_y1.Replace(".", ",")
                                        jebox_9_tekst_y1 = jebox_9_tekst_y1.Replace(".", ",")
                                        jebox_10_tekst_y1 = jebox_10_tekst_y1.Replace(".", ",")
                                        jebox_11_tekst_y1 = jebox_11_tekst_y1.Replace(".", ",")
                                        jebox_12_tekst_y1 = jebox_12_tekst_y1.Replace(".", ",")
                                        jebox_13_tekst_y1 = jebox_13_tekst_y1.Replace(".", ",")
                                        jebox_14_tekst_y1 = jebox_14_tekst_y1.Replace(".", ",")
                                        jebox_15_tekst_y1 = jebox_15_tekst_y1.Replace(".", ",")
                                        jebox_16_tekst_y1 = jebox_16_tekst_y1.Replace(".", ",")
                                        jebox_17_tekst_y1 = jebox_17_tekst_y1.Replace(".", ",")
                                        jebox_18_tekst_y1 = jebox_18_tekst_y1.Replace(".", ",")
                                        jebox_19_tekst_y1 = jebox_19_tekst_y1.Replace(".", ",")
                                        jebox_20_tekst_y1 = jebox_20_tekst_y1.Replace(".", ",")
                                        jebox_21_tekst_y1 = jebox_21_tekst_y1.Replace(".", ",")
                                        jebox_22_tekst_y1 = jebox_22_tekst_y1.Replace(".", ",")
                                        jebox_23_tekst_y1 = jebox_23_tekst_y1.Replace(".", ",")
                                        jebox_24_tekst_y1 = jebox_24_tekst_y1.Replace(".", ",")
                                        jebox_25_tekst_y1 = jebox_25_tekst_y1.Replace(".", ",")
                                        jebox_26_tekst_y1 = jebox_26_tekst_y1.Replace(".", ",")
                                        jebox_27_tekst_y1 = jebox_27_tekst_y1.Replace(".", ",")
                                        jebox_28_tekst_y1 = jebox_28_tekst_y1.Replace(".", ",")
                                        jebox_29_tekst_y1 = jebox_29_tekst_y1.Replace(".", ",")
                                    End If

                                    ' Only labels marked "TEKST CIJEVI" with the same
                                    ' identifier as the pipe are erased; other objects on the
                                    ' label layer stay.
                                    If jebox_1_tekst_y1 = "TEKST CIJEVI" And jebox_0_tekst_y1 = jebox_0 Then pp.Erase()
                                Next
                            End If
                            ' The pipe goes last, after its labels, in the same transaction.
                            ent.Erase()
                            ' The label erasures from the loop and the pipe erasure become final
                            ' together here. If any label had lacked ESScad XData, the loop would
                            ' have left before this point and none of them would be erased.
                            acTrans.Commit()
                            acTrans.Dispose()
                            Exit Sub
                        End If
                    End If

                    '---------------------------------------------------------------- okno
                    If TypeOf ent Is BlockReference Then
                        Dim blok_u As BlockReference = ent
                        ' These module fields record the shaft's original position and
                        ' rotation before the block is moved below. Pipe ends are matched
                        ' against tocka1_move, not against the block's later position, so this
                        ' capture must stay ahead of the Position assignment.
                        move_id = ent.ObjectId
                        tocka1_move = blok_u.Position
                        ' move_id, tocka1_move and rotacija1_move are not declared in this method,
                        ' so their values outlive the call. They are assigned even when a check
                        ' below then aborts without commit.
                        rotacija1_move = blok_u.Rotation
                        ' Stays "0" until the chainage section sets it from slot 22. The label
                        ' removal call near the end uses whatever it holds at that point.
                        Dim oznaka_kanala_k As String = "0"
                        Dim acRegAppTbl As RegAppTable = acTrans.GetObject(acDb.RegAppTableId, OpenMode.ForRead)
                        If Not acRegAppTbl.Has("ESScad") Then
                            acRegAppTbl.UpgradeOpen()
                            Dim acRegAppTblRec As New RegAppTableRecord
                            acRegAppTblRec.Name = "ESScad"
                            acRegAppTbl.Add(acRegAppTblRec)
                            acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                        End If
                        Dim pr_brojac As Integer = 0
                        ' A block without ESScad XData is rejected here. The fields above are
                        ' already set, but nothing in the drawing has been touched.
                        Dim acReSulTG1 As ResultBuffer = ent.GetXDataForApplication("ESScad")
                        If acReSulTG1 Is Nothing Then
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        ' Drops the first ten characters of the layer name, e.g.
                        ' "ESS_KANAL_K1" gives "K1". The shaft must sit on a layer at least
                        ' ten characters long, or Right throws.
                        Dim strana_okna As String = Right(ent.Layer, ent.Layer.Length - 10)
                        ' A shaft on a flipped channel is refused before anything is changed.
                        If UTVRDIVANJE_FLIP_KANALA(strana_okna) = 1 Then
                            ' The flip test runs before the XData loop, so a refused shaft leaves
                            ' the drawing unchanged. Only a return of exactly 1 refuses; any other
                            ' value lets the deletion continue.
                            MsgBox("Nemoguće obrisati okno zakrenutog kanala!", vbOKOnly, "ESScad - Upozorenje")
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        ' Same slot layout as for texts and lines: entry n of the buffer goes
                        ' to jebox_(n-1).
                        For Each acTv As TypedValue In acReSulTG1
                            ' jebox_21 receives slot 22, the value tested for ";" below and later
                            ' kept as kanali_okna.
                            If pr_brojac = 1 Then jebox_0 = acTv.Value.ToString    'oznaka kanala
                            If pr_brojac = 2 Then jebox_1 = acTv.Value.ToString    'naziv iz padajuceg izbornika
                            If pr_brojac = 3 Then jebox_2 = acTv.Value.ToString    'tip objekta
                            If pr_brojac = 4 Then jebox_3 = acTv.Value.ToString    'naziv objekta
                            If pr_brojac = 5 Then jebox_4 = acTv.Value.ToString
                            If pr_brojac = 6 Then jebox_5 = acTv.Value.ToString
                            If pr_brojac = 7 Then jebox_6 = acTv.Value.ToString
                            If pr_brojac = 8 Then jebox_7 = acTv.Value.ToString
                            If pr_brojac = 9 Then jebox_8 = acTv.Value.ToString
                            If pr_brojac = 10 Then jebox_9 = acTv.Value.ToString
                            If pr_brojac = 11 Then jebox_10 = acTv.Value.ToString
                            If pr_brojac = 12 Then jebox_11 = acTv.Value.ToString
                            If pr_brojac = 13 Then jebox_12 = acTv.Value.ToString
                            If pr_brojac = 14 Then jebox_13 = acTv.Value.ToString
                            If pr_brojac = 15 Then jebox_14 = acTv.Value.ToString
                            If pr_brojac = 16 Then jebox_15 = acTv.Value.ToString
                            If pr_brojac = 17 Then jebox_16 = acTv.Value.ToString
                            If pr_brojac = 18 Then jebox_17 = acTv.Value.ToString
                            If pr_brojac = 19 Then jebox_18 = acTv.Value.ToString
                            If pr_brojac = 20 Then jebox_19 = acTv.Value.ToString
                            If pr_brojac = 21 Then jebox_20 = acTv.Value.ToString
                            If pr_brojac = 22 Then jebox_21 = acTv.Value.ToString
                            If pr_brojac = 23 Then jebox_22 = acTv.Value.ToString
                            If pr_brojac = 24 Then jebox_23 = acTv.Value.ToString
                            If pr_brojac = 25 Then jebox_24 = acTv.Value.ToString
                            If pr_brojac = 26 Then jebox_25 = acTv.Value.ToString
                            If pr_brojac = 27 Then jebox_26 = acTv.Value.ToString
                            If pr_brojac = 28 Then jebox_27 = acTv.Value.ToString
                            If pr_brojac = 29 Then jebox_28 = acTv.Value.ToString
                            If pr_brojac = 30 Then jebox_29 = acTv.Value.ToString
                            pr_brojac = pr_brojac + 1
                        Next
                        Dim prprkt_pquur As Double = 0.6
                        If Mid(prprkt_pquur.ToString, 2, 1) = "." Then
                            jebox_1 = jebox_1.Replace(",", ".")
                            jebox_2 = jebox_2.Replace(",", ".")
                            jebox_3 = jebox_3.Replace(",", ".")
                            jebox_4 = jebox_4.Replace(",", ".")
                            jebox_5 = jebox_5.Replace(",", ".")
                            jebox_6 = jebox_6.Replace(",", ".")
                            jebox_7 = jebox_7.Replace(",", ".")
                            jebox_8 = jebox_8.Replace(",", ".")
                            jebox_9 = jebox_9.Replace(",", ".")
                            jebox_10 = jebox_10.Replace(",", ".")
                            jebox_11 = jebox_11.Replace(",", ".")
                            jebox_12 = jebox_12.Replace(",", ".")
                            jebox_13 = jebox_13.Replace(",", ".")
                            jebox_14 = jebox_14.Replace(",", ".")
                            jebox_15 = jebox_15.Replace(",", ".")
                            jebox_16 = jebox_16.Replace(",", ".")
                            jebox_17 = jebox_17.Replace(",", ".")
                            jebox_18 = jebox_18.Replace(",", ".")
                            jebox_19 = jebox_19.Replace(",", ".")
                            jebox_20 = jebox_20.Replace(",", ".")
                            jebox_21 = jebox_21.Replace(",", ".")
                            jebox_22 = jebox_22.Replace(",", ".")
                            jebox_23 = jebox_23.Replace(",", ".")
                            jebox_24 = jebox_24.Replace(",", ".")
                            jebox_25 = jebox_25.Replace(",", ".")
                            jebox_26 = jebox_26.Replace(",", ".")
                            jebox_27 = jebox_27.Replace(",", ".")
                            jebox_28 = jebox_28.Replace(",", ".")
                            jebox_29 = jebox_29.Replace(",", ".")
                        End If
                        If Mid(prprkt_pquur.ToString, 2, 1) = "," Then
                            jebox_1 = jebox_1.Replace(".", ",")
                            jebox_2 = jebox_2.Replace(".", ",")
                            jebox_3 = jebox_3.Replace(".", ",")
                            jebox_4 = jebox_4.Replace(".", ",")
                            jebox_5 = jebox_5.Replace(".", ",")
                            jebox_6 = jebox_6.Replace(".", ",")
                            jebox_7 = jebox_7.Replace(".", ",")
                            jebox_8 = jebox_8.Replace(".", ",")
                            jebox_9 = jebox_9.Replace(".", ",")
                            jebox_10 = jebox_10.Replace(".", ",")
                            jebox_11 = jebox_11.Replace(".", ",")
                            jebox_12 = jebox_12.Replace(".", ",")
                            jebox_13 = jebox_13.Replace(".", ",")
                            jebox_14 = jebox_14.Replace(".", ",")
                            jebox_15 = jebox_15.Replace(".", ",")
                            jebox_16 = jebox_16.Replace(".", ",")
                            jebox_17 = jebox_17.Replace(".", ",")
                            jebox_18 = jebox_18.Replace(".", ",")
                            jebox_19 = jebox_19.Replace(".", ",")
                            jebox_20 = jebox_20.Replace(".", ",")
                            jebox_21 = jebox_21.Replace(".", ",")
                            jebox_22 = jebox_22.Replace(".", ",")
                            jebox_23 = jebox_23.Replace(".", ",")
                            jebox_24 = jebox_24.Replace(".", ",")
                            jebox_25 = jebox_25.Replace(".", ",")
                            jebox_26 = jebox_26.Replace(".", ",")
                            jebox_27 = jebox_27.Replace(".", ",")
                            jebox_28 = jebox_28.Replace(".", ",")
                            jebox_29 = jebox_29.Replace(".", ",")
                        End If

                        ' A shaft label block is erased on its own, without touching the
                        ' channel.
                        If jebox_1 = "TEKST RO" Then
                            ' Checked before the ";" test and before BRISI_TEKST_RO1. A label
                            ' block is therefore erased whatever its slot 22 holds, and no
                            ' chainage work is done for it.
                            ent.Erase()
                            acTrans.Commit()
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        ' A shaft listed in more than one channel (slot 22 holds several names
                        ' separated by ";") is refused. The side channel has to be deleted
                        ' first.
                        If InStr(1, jebox_21, ";") = 0 Then
                        Else
                            ' InStr returns the 1-based position of ";", or 0 when it is absent.
                            ' "K1" gives 0 and passes; "K1;K2" gives 3 and ends here.
                            MsgBox("Nemoguće obrisati prvo okno sporednog kanala, obrišite sporedni kanal i zatim obrišite okno!", vbOKOnly, "ESScad - Upozorenje")
                            ' Nothing in the drawing has changed on this path. A registration of
                            ' ESScad made above, if any, is rolled back with the transaction.
                            acRegAppTbl.Dispose()
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        Dim prprkt_pquur0 As Double = 0.6
                        ' A second pass over the same slots. After the first pass only one
                        ' separator character remains, so this rewrite leaves every value as it
                        ' was.
                        If Mid(prprkt_pquur0.ToString, 2, 1) = "." Then
                            jebox_1 = jebox_1.Replace(",", ".")
                            jebox_2 = jebox_2.Replace(",", ".")
                            jebox_3 = jebox_3.Replace(",", ".")
                            jebox_4 = jebox_4.Replace(",", ".")
                            jebox_5 = jebox_5.Replace(",", ".")
                            jebox_6 = jebox_6.Replace(",", ".")
                            jebox_7 = jebox_7.Replace(",", ".")
                            jebox_8 = jebox_8.Replace(",", ".")
                            jebox_9 = jebox_9.Replace(",", ".")
                            jebox_10 = jebox_10.Replace(",", ".")
                            jebox_11 = jebox_11.Replace(",", ".")
                            jebox_12 = jebox_12.Replace(",", ".")
                            jebox_13 = jebox_13.Replace(",", ".")
                            jebox_14 = jebox_14.Replace(",", ".")
                            jebox_15 = jebox_15.Replace(",", ".")
                            jebox_16 = jebox_16.Replace(",", ".")
                            jebox_17 = jebox_17.Replace(",", ".")
                            jebox_18 = jebox_18.Replace(",", ".")
                            jebox_19 = jebox_19.Replace(",", ".")
                            jebox_20 = jebox_20.Replace(",", ".")
                            jebox_21 = jebox_21.Replace(",", ".")
                            jebox_22 = jebox_22.Replace(",", ".")
                            jebox_23 = jebox_23.Replace(",", ".")
                            jebox_24 = jebox_24.Replace(",", ".")
                            jebox_25 = jebox_25.Replace(",", ".")
                            jebox_26 = jebox_26.Replace(",", ".")
                            jebox_27 = jebox_27.Replace(",", ".")
                            jebox_28 = jebox_28.Replace(",", ".")
                            jebox_29 = jebox_29.Replace(",", ".")
                        End If
                        If Mid(prprkt_pquur0.ToString, 2, 1) = "," Then
                            jebox_1 = jebox_1.Replace(".", ",")
                            jebox_2 = jebox_2.Replace(".", ",")
                            jebox_3 = jebox_3.Replace(".", ",")
                            jebox_4 = jebox_4.Replace(".", ",")
                            jebox_5 = jebox_5.Replace(".", ",")
                            jebox_6 = jebox_6.Replace(".", ",")
                            jebox_7 = jebox_7.Replace(".", ",")
                            jebox_8 = jebox_8.Replace(".", ",")
                            jebox_9 = jebox_9.Replace(".", ",")
                            jebox_10 = jebox_10.Replace(".", ",")
                            jebox_11 = jebox_11.Replace(".", ",")
                            jebox_12 = jebox_12.Replace(".", ",")
                            jebox_13 = jebox_13.Replace(".", ",")
                            jebox_14 = jebox_14.Replace(".", ",")
                            jebox_15 = jebox_15.Replace(".", ",")
                            jebox_16 = jebox_16.Replace(".", ",")
                            jebox_17 = jebox_17.Replace(".", ",")
                            jebox_18 = jebox_18.Replace(".", ",")
                            jebox_19 = jebox_19.Replace(".", ",")
                            jebox_20 = jebox_20.Replace(".", ",")
                            jebox_21 = jebox_21.Replace(".", ",")
                            jebox_22 = jebox_22.Replace(".", ",")
                            jebox_23 = jebox_23.Replace(".", ",")
                            jebox_24 = jebox_24.Replace(".", ",")
                            jebox_25 = jebox_25.Replace(".", ",")
                            jebox_26 = jebox_26.Replace(".", ",")
                            jebox_27 = jebox_27.Replace(".", ",")
                            jebox_28 = jebox_28.Replace(".", ",")
                            jebox_29 = jebox_29.Replace(".", ",")
                        End If

                        ' Kept apart because jebox_0 to jebox_29 are overwritten later while
                        ' pipes and labels are read.
                        kanali_okna = jebox_21
                        oib_okna = jebox_0
                        ' Slot 18 of the shaft, kept as text. Only the exact value "m" later makes
                        ' br_m 1; any other unit gives 100.
                        jedinica_mjere = jebox_17

                        ' Only inspection shafts go further. Any other block with ESScad XData
                        ' is left unchanged.
                        If jebox_1 <> "REVIZIJSKO OKNO" Then
                            ' Leaves before BRISI_TEKST_RO1, the line selection and the block
                            ' move. A non-shaft block with ESScad XData therefore stays exactly as
                            ' it was.
                            acRegAppTbl.Dispose()
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        ' From here on, the scale follows the shaft's own unit, not ESS_SIT: 1
                        ' for metres, 100 otherwise.
                        If jedinica_mjere = "m" Then br_m = 1 Else br_m = 100

                        ' Slots 2, 17, 11 and 12 of the shaft are copied into fields declared
                        ' outside this method, before any drawing change.
                        podatak2_move = jebox_1
                        podatak17_move = jebox_16
                        podatak11_move = jebox_10
                        podatak12_move = jebox_11
                        ' Removes the shaft's label texts while its identifier and layer are
                        ' still valid.
                        crtanje_uzduznog_module.BRISI_TEKST_RO1(jebox_0, ent.Layer)

                        ' All ESScad lines are selected now. They are opened and checked
                        ' against the original shaft position further down.
                        Dim idArray_poly As New ObjectIdCollection
                        ' Two entries: entity type Line and application ESScad. Label marker lines
                        ' match too; the pipe test further down keeps only lines whose slot 2 is
                        ' "CIJEV".
                        Dim filter_linije(1) As TypedValue
                        filter_linije.SetValue(New TypedValue(0, "Line,"), 0)
                        filter_linije.SetValue(New TypedValue(1001, "ESScad"), 1)
                        Dim filList3_ As New SelectionFilter(filter_linije)
                        Dim acEd3_ As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        ' The ids are collected now, before the shaft is moved and chainages are
                        ' rewritten. A status other than OK skips the pipe section further down,
                        ' but not the chainage or profile steps.
                        Dim result3_ As PromptSelectionResult = acEd3_.SelectAll(filList3_)

                        ' Gives the same text as strana_okna. It names the channel for the
                        ' previous-object lookup, both identifier removals, ESSULT15 and the
                        ' identifier-list check after the shaft is erased.
                        Dim oznaka_kanala As String = Right(blok_u.Layer, blok_u.Layer.Length - 10)
                        ' The object before this shaft in the channel gives the point the
                        ' shaft is moved to.
                        Dim oib_prije As String = crtanje_uzduznog_module.oib_objekta_prije(oib_okna, oznaka_kanala)
                        ' The helper gets only the previous object's identifier and answers with
                        ' one string. Its three fields are split on ";" below.
                        Dim pozicija_prije As String = crtanje_uzduznog_module.pozicija_roa_prije_i_stacionaza_1(oib_prije)
                        ' The helper answers "x;y;chainage". "0;0;0" means no usable previous
                        ' position, and the command stops without committing.
                        If pozicija_prije = "0;0;0" Then
                            ' The comparison is on exact text. Only "0;0;0" stops here; any other
                            ' answer is split and parsed.
                            acRegAppTbl.Dispose()
                            acTrans.Dispose()
                            Exit Sub
                        End If
                        ' The three fields are parsed with CDbl in the current culture.
                        Dim pozicija_prije_str() As String = pozicija_prije.Split(";"c)
                        ' Only the first two fields are used, and Z is fixed at 0. With a dot as
                        ' separator, "1250.5;840.25;123.4" gives the point (1250.5, 840.25, 0).
                        Dim tocka_prije As New Point3d(CDbl(pozicija_prije_str(0)), CDbl(pozicija_prije_str(1)), 0)
                        ' The block is moved onto the previous shaft's position before the
                        ' chainage is computed. The distance below is therefore measured from
                        ' this new position, not from where the shaft stood.
                        blok_u.Position = New Point3d(tocka_prije.X, tocka_prije.Y, 0)

                        '------------------------------------------ nova stacionaza okna
                        Dim pozicija_prije1 As String = crtanje_uzduznog_module.pozicija_roa_prije_i_stacionaza_1(oib_prije)
                        ' The literal uses a comma whatever the culture. It stays only when this
                        ' second lookup also answers "0;0;0".
                        Dim stacionaza_tekst As String = "0+000,00"
                        If pozicija_prije1 = "0;0;0" Then
                        Else
                            Dim pozicija_str() As String = pozicija_prije1.Split(";"c)
                            ' Coordinates are divided by br_m to get metres. For example, with
                            ' br_m = 100, a difference of 3000 in X and 4000 in Y gives 30 and
                            ' 40, so 50.00 m is added to the previous shaft's chainage.
                            Dim dx2 As Double = ((blok_u.Position.X - CDbl(pozicija_str(0))) * (1 / br_m)) ^ 2
                            Dim dy2 As Double = ((blok_u.Position.Y - CDbl(pozicija_str(1))) * (1 / br_m)) ^ 2
                            ' Straight-line distance in metres, from the two squared components
                            ' computed above.
                            Dim udaljenost As Double = Math.Sqrt(dx2 + dy2)
                            ' Math.Round with two digits uses the default to-even rule for exact
                            ' halves. The rounded distance is what gets added to the chainage.
                            Dim udaljenost_r As Double = Math.Round(udaljenost, 2)
                            ' The previous shaft's chainage on this channel: a branch's first
                            ' shaft, on the main channel too, counts 0 here.
                            Dim stacionaza As Double = Module2.vrati_STACIONAZu_okna(oib_prije, blok_u.Layer) + udaljenost_r
                            ' The shaft's own chainage is written before the loop below,
                            ' because that loop starts from oib_okna and reads its stored
                            ' chainage. The block is erased only after the loop, so oib_okna
                            ' can still be found here.
                            crtanje_uzduznog_module.promjeni_podatke_ro_stacionaza(oib_okna, stacionaza.ToString, blok_u.Layer)
                            ' Both parts are strings. With Option Strict Off, the Long and Double
                            ' results below are turned into text on assignment.
                            Dim km_dio As String = "0"
                            Dim m_dio As String = "0"
                            ' Splits the chainage into kilometres and metres, e.g. 1234.567
                            ' gives km_dio 1 and m_dio "234.57", shown as "1+234.57". Format
                            ' uses the current culture, so the decimal separator may be a
                            ' comma, as in the "0+000,00" default.
                            If CLng(Math.Truncate(stacionaza)) \ 1000 = 0 Then
                                km_dio = "0"
                                m_dio = Math.Round(stacionaza Mod 1000, 2)
                                ' Mod keeps the fractional part. For example, 2050.4 Mod 1000 is
                                ' 50.4, which "000.00" pads to "050.40".
                                m_dio = Format(stacionaza Mod 1000, "000.00")
                            Else
                                ' Integer division of the truncated chainage: 12345.6 gives 12345
                                ' and then 12, so the text becomes "12+345.60".
                                km_dio = CLng(Math.Truncate(stacionaza)) \ 1000
                                m_dio = Math.Round(stacionaza Mod 1000, 2)
                                m_dio = Format(stacionaza Mod 1000, "000.00")
                            End If
                            ' For example, 50.4 gives "0+050.40", or "0+050,40" where the comma is
                            ' the separator.
                            stacionaza_tekst = km_dio & "+" & m_dio
                        End If

                        '------------------------------------------ stacionaze okana poslije ovog okna
                        If InStr(1, kanali_okna, ";") = 0 Then
                            ' With no ";" in slot 22, the whole value is the channel tag. For
                            ' example, "K1" gives the layer "ESS_KANAL_K1" in the calls below.
                            oznaka_kanala_k = kanali_okna
                            Dim oib_tren As String = oib_okna
                            ' The loop below runs this many times. When no shaft follows, it does
                            ' not run and no later chainage is rewritten.
                            Dim broj_poslije As Integer = crtanje_uzduznog_module.broj_okna_u_kanalu_poslje_ovog_okna(oib_tren, oznaka_kanala_k)
                            ' Tested only against zero, to choose how the first step's chainage
                            ' starts.
                            Dim broj_prije As Integer = crtanje_uzduznog_module.broj_okna_u_kanalu_prije_ovog_okna(oib_tren, oznaka_kanala_k)
                            ' Walks the shafts after this one in channel order. Each step adds
                            ' the distance from the current shaft to the next to the current
                            ' shaft's chainage, and writes it to the next shaft. The order
                            ' matters: each step reads the chainage written by the step before
                            ' it.
                            For i_o As Integer = 1 To broj_poslije
                                ' The answer is split below into X, Y and chainage. The third
                                ' field is the base the measured step is added to.
                                Dim poz_tren As String = crtanje_uzduznog_module.pozicija_roa_prije_i_stacionaza_1(oib_tren)
                                ' The next identifier in channel order, looked up from the current
                                ' one and the channel tag.
                                Dim oib_sljed As String = crtanje_uzduznog_module.oib_objekta_poslije(oib_tren, oznaka_kanala_k)
                                ' The next shaft's position is fetched before its chainage is
                                ' written. Only its X and Y fields are used; its stored chainage
                                ' is not read.
                                Dim poz_sljed As String = crtanje_uzduznog_module.pozicija_roa_prije_i_stacionaza_1(oib_sljed)
                                ' Stays at this default when no position comes back for the
                                ' current shaft.
                                Dim stac_tekst As String = "0+000,00"
                                If poz_tren = "0;0;0" Then
                                Else
                                    Dim poz_tren_str() As String = poz_tren.Split(";"c)
                                    Dim poz_sljed_str() As String = poz_sljed.Split(";"c)
                                    ' Next minus current, then squared, so the direction of the
                                    ' difference does not affect the distance.
                                    Dim dx2 As Double = ((CDbl(poz_sljed_str(0)) - CDbl(poz_tren_str(0))) * (1 / br_m)) ^ 2
                                    Dim dy2 As Double = ((CDbl(poz_sljed_str(1)) - CDbl(poz_tren_str(1))) * (1 / br_m)) ^ 2
                                    Dim udaljenost As Double = Math.Sqrt(dx2 + dy2)
                                    ' Rounded before the sum, so each step adds a distance with at
                                    ' most two decimals.
                                    Dim udaljenost_r As Double = Math.Round(udaljenost, 2)
                                    ' Worked example with br_m = 1: a current chainage of 100.00
                                    ' and a next shaft 30 units away give 130.00. A further shaft
                                    ' 20 units on gives 150.00, because that step starts from the
                                    ' 130.00 just written.
                                    Dim stacionaza As Double = CDbl(poz_tren_str(2)) + udaljenost_r
                                    ' When no shaft lies before this one, the first step
                                    ' starts the chainage from zero and uses only the measured
                                    ' distance, instead of adding it to a stored chainage.
                                    If broj_prije = 0 And i_o = 1 Then
                                        ' For example, a measured distance of 42.37 gives 42.37
                                        ' for the first following shaft, whatever chainage is
                                        ' stored on the starting one.
                                        stacionaza = udaljenost_r
                                    Else
                                        stacionaza = CDbl(poz_tren_str(2)) + udaljenost_r
                                    End If
                                    ' stacionaza.ToString follows the current culture; 130.5
                                    ' becomes "130,5" where the comma is the separator. The layer
                                    ' is built from the channel tag here, not taken from the
                                    ' block.
                                    crtanje_uzduznog_module.promjeni_podatke_ro_stacionaza(oib_sljed, stacionaza.ToString, "ESS_KANAL_" & oznaka_kanala_k)
                                    Dim km_dio As String = "0"
                                    Dim m_dio As String = "0"
                                    If CLng(Math.Truncate(stacionaza)) \ 1000 = 0 Then
                                        km_dio = "0"
                                        m_dio = Math.Round(stacionaza Mod 1000, 2)
                                        m_dio = Format(stacionaza Mod 1000, "000.00")
                                    Else
                                        km_dio = CLng(Math.Truncate(stacionaza)) \ 1000
                                        m_dio = Math.Round(stacionaza Mod 1000, 2)
                                        m_dio = Format(stacionaza Mod 1000, "000.00")
                                    End If
                                    stac_tekst = km_dio & "+" & m_dio
                                End If
                                ' The label is rewritten even when no position came back; in
                                ' that case it gets the "0+000,00" default.
                                crtanje_uzduznog_module.promjena_TEKST_RO("ESS_KANAL_" & oznaka_kanala_k, oib_sljed, jedinica_mjere, stac_tekst)
                                ' Advances even when no position came back, so the walk always
                                ' takes broj_poslije steps along oib_objekta_poslije.
                                oib_tren = oib_sljed
                            Next
                        Else
                            ' One pass of the same chainage walk for each channel listed in
                            ' slot 22.
                            Dim kanali_str() As String = kanali_okna.Split(";"c)
                            ' One pass per listed channel; "K1;K2" gives indices 0 and 1.
                            For i_k As Integer = 0 To UBound(kanali_str)
                                ' Reset for each channel, so every pass starts from the deleted
                                ' shaft, not from where the previous channel's walk ended.
                                Dim oib_tren As String = oib_okna
                                oznaka_kanala_k = kanali_str(i_k)
                                ' Counted again for each channel, from the deleted shaft, on the
                                ' channel of this pass.
                                Dim broj_poslije As Integer = crtanje_uzduznog_module.broj_okna_u_kanalu_poslje_ovog_okna(oib_tren, oznaka_kanala_k)
                                Dim broj_prije As Integer = crtanje_uzduznog_module.broj_okna_u_kanalu_prije_ovog_okna(oib_tren, oznaka_kanala_k)
                                ' The same steps as the single-channel walk, with the counts of
                                ' this pass.
                                For i_o As Integer = 1 To broj_poslije
                                    Dim poz_tren As String = crtanje_uzduznog_module.pozicija_roa_prije_i_stacionaza_1(oib_tren)
                                    Dim oib_sljed As String = crtanje_uzduznog_module.oib_objekta_poslije(oib_tren, oznaka_kanala_k)
                                    Dim poz_sljed As String = crtanje_uzduznog_module.pozicija_roa_prije_i_stacionaza_1(oib_sljed)
                                    Dim stac_tekst As String = "0+000,00"
                                    If poz_tren = "0;0;0" Then
                                    Else
                                        Dim poz_tren_str() As String = poz_tren.Split(";"c)
                                        Dim poz_sljed_str() As String = poz_sljed.Split(";"c)
                                        Dim dx2 As Double = ((CDbl(poz_sljed_str(0)) - CDbl(poz_tren_str(0))) * (1 / br_m)) ^ 2
                                        Dim dy2 As Double = ((CDbl(poz_sljed_str(1)) - CDbl(poz_tren_str(1))) * (1 / br_m)) ^ 2
                                        Dim udaljenost As Double = Math.Sqrt(dx2 + dy2)
                                        Dim udaljenost_r As Double = Math.Round(udaljenost, 2)
                                        Dim stacionaza As Double = CDbl(poz_tren_str(2)) + udaljenost_r
                                        ' The zero-start rule is judged per channel, since
                                        ' broj_prije is recounted on each pass.
                                        If broj_prije = 0 And i_o = 1 Then
                                            stacionaza = udaljenost_r
                                        Else
                                            stacionaza = CDbl(poz_tren_str(2)) + udaljenost_r
                                        End If
                                        ' Written with the layer of the channel walked in this
                                        ' pass.
                                        crtanje_uzduznog_module.promjeni_podatke_ro_stacionaza(oib_sljed, stacionaza.ToString, "ESS_KANAL_" & oznaka_kanala_k)
                                        Dim km_dio As String = "0"
                                        Dim m_dio As String = "0"
                                        If CLng(Math.Truncate(stacionaza)) \ 1000 = 0 Then
                                            km_dio = "0"
                                            m_dio = Math.Round(stacionaza Mod 1000, 2)
                                            m_dio = Format(stacionaza Mod 1000, "000.00")
                                        Else
                                            km_dio = CLng(Math.Truncate(stacionaza)) \ 1000
                                            m_dio = Math.Round(stacionaza Mod 1000, 2)
                                            m_dio = Format(stacionaza Mod 1000, "000.00")
                                        End If
                                        stac_tekst = km_dio & "+" & m_dio
                                    End If
                                    ' Relabels the next shaft on this pass's channel, using the
                                    ' shaft's own unit.
                                    crtanje_uzduznog_module.promjena_TEKST_RO("ESS_KANAL_" & oznaka_kanala_k, oib_sljed, jedinica_mjere, stac_tekst)
                                    oib_tren = oib_sljed
                                Next
                            Next
                        End If

                        '------------------------------------------ cijevi spojene na okno
                        If result3_.Status = PromptStatus.OK Then
                            Dim selectedSS3 As SelectionSet = result3_.Value
                            ' The selection made before the block was moved and the chainages were
                            ' rewritten. Each id is opened and checked below.
                            idArray_poly = New ObjectIdCollection(selectedSS3.GetObjectIds)
                            For Each item As Object In idArray_poly
                                ' Opened for write because its end point may be moved or the
                                ' whole pipe erased.
                                Dim ent_l As Entity = acTrans.GetObject(item, OpenMode.ForWrite)
                                ' Reset for each line, so each buffer is read from its own index
                                ' 0.
                                Dim pr_brojac1 As Integer = 0
                                Dim acReSulTG3 As ResultBuffer = ent_l.GetXDataForApplication("ESScad")
                                If acReSulTG3 Is Nothing Then
                                    ' Leaving here rolls back everything done in acTrans so far,
                                    ' including the block move and any pipe edits already made.
                                    acTrans.Dispose()
                                    Exit Sub
                                End If
                                ' Reading the pipe's XData overwrites jebox_*; the shaft
                                ' values were saved in kanali_okna, oib_okna and jebox_*
                                ' copies above.
                                For Each acTv1 As TypedValue In acReSulTG3
                                    If pr_brojac1 = 1 Then jebox_0 = acTv1.Value.ToString    'oznaka kanala
                                    If pr_brojac1 = 2 Then jebox_1 = acTv1.Value.ToString    'naziv iz padajuceg izbornika
                                    If pr_brojac1 = 3 Then jebox_2 = acTv1.Value.ToString    'tip objekta
                                    If pr_brojac1 = 4 Then jebox_3 = acTv1.Value.ToString    'naziv objekta
                                    If pr_brojac1 = 5 Then jebox_4 = acTv1.Value.ToString
                                    If pr_brojac1 = 6 Then jebox_5 = acTv1.Value.ToString
                                    If pr_brojac1 = 7 Then jebox_6 = acTv1.Value.ToString
                                    If pr_brojac1 = 8 Then jebox_7 = acTv1.Value.ToString
                                    If pr_brojac1 = 9 Then jebox_8 = acTv1.Value.ToString
                                    If pr_brojac1 = 10 Then jebox_9 = acTv1.Value.ToString
                                    If pr_brojac1 = 11 Then jebox_10 = acTv1.Value.ToString
                                    If pr_brojac1 = 12 Then jebox_11 = acTv1.Value.ToString
                                    If pr_brojac1 = 13 Then jebox_12 = acTv1.Value.ToString
                                    If pr_brojac1 = 14 Then jebox_13 = acTv1.Value.ToString
                                    If pr_brojac1 = 15 Then jebox_14 = acTv1.Value.ToString
                                    If pr_brojac1 = 16 Then jebox_15 = acTv1.Value.ToString
                                    If pr_brojac1 = 17 Then jebox_16 = acTv1.Value.ToString
                                    If pr_brojac1 = 18 Then jebox_17 = acTv1.Value.ToString
                                    If pr_brojac1 = 19 Then jebox_18 = acTv1.Value.ToString
                                    If pr_brojac1 = 20 Then jebox_19 = acTv1.Value.ToString
                                    If pr_brojac1 = 21 Then jebox_20 = acTv1.Value.ToString
                                    If pr_brojac1 = 22 Then jebox_21 = acTv1.Value.ToString
                                    If pr_brojac1 = 23 Then jebox_22 = acTv1.Value.ToString
                                    If pr_brojac1 = 24 Then jebox_23 = acTv1.Value.ToString
                                    If pr_brojac1 = 25 Then jebox_24 = acTv1.Value.ToString
                                    If pr_brojac1 = 26 Then jebox_25 = acTv1.Value.ToString
                                    If pr_brojac1 = 27 Then jebox_26 = acTv1.Value.ToString
                                    If pr_brojac1 = 28 Then jebox_27 = acTv1.Value.ToString
                                    If pr_brojac1 = 29 Then jebox_28 = acTv1.Value.ToString
                                    If pr_brojac1 = 30 Then jebox_29 = acTv1.Value.ToString
                                    pr_brojac1 = pr_brojac1 + 1
                                Next
                                ' The same separator rewrite, applied to the pipe's own values
                                ' before dn_cijevi and pad_cijevi are taken from them.
                                Dim prprkt_pquur1 As Double = 0.6
                                If Mid(prprkt_pquur1.ToString, 2, 1) = "." Then
                                    jebox_1 = jebox_1.Replace(",", ".")
                                    jebox_2 = jebox_2.Replace(",", ".")
                                    jebox_3 = jebox_3.Replace(",", ".")
                                    jebox_4 = jebox_4.Replace(",", ".")
                                    jebox_5 = jebox_5.Replace(",", ".")
                                    jebox_6 = jebox_6.Replace(",", ".")
                                    jebox_7 = jebox_7.Replace(",", ".")
                                    jebox_8 = jebox_8.Replace(",", ".")
                                    jebox_9 = jebox_9.Replace(",", ".")
                                    jebox_10 = jebox_10.Replace(",", ".")
                                    jebox_11 = jebox_11.Replace(",", ".")
                                    jebox_12 = jebox_12.Replace(",", ".")
                                    jebox_13 = jebox_13.Replace(",", ".")
                                    jebox_14 = jebox_14.Replace(",", ".")
                                    jebox_15 = jebox_15.Replace(",", ".")
                                    jebox_16 = jebox_16.Replace(",", ".")
                                    jebox_17 = jebox_17.Replace(",", ".")
                                    jebox_18 = jebox_18.Replace(",", ".")
                                    jebox_19 = jebox_19.Replace(",", ".")
                                    jebox_20 = jebox_20.Replace(",", ".")
                                    jebox_21 = jebox_21.Replace(",", ".")
                                    jebox_22 = jebox_22.Replace(",", ".")
                                    jebox_23 = jebox_23.Replace(",", ".")
                                    jebox_24 = jebox_24.Replace(",", ".")
                                    jebox_25 = jebox_25.Replace(",", ".")
                                    jebox_26 = jebox_26.Replace(",", ".")
                                    jebox_27 = jebox_27.Replace(",", ".")
                                    jebox_28 = jebox_28.Replace(",", ".")
                                    jebox_29 = jebox_29.Replace(",", ".")
                                End If
                                If Mid(prprkt_pquur1.ToString, 2, 1) = "," Then
                                    jebox_1 = jebox_1.Replace(".", ",")
                                    jebox_2 = jebox_2.Replace(".", ",")
                                    jebox_3 = jebox_3.Replace(".", ",")
                                    jebox_4 = jebox_4.Replace(".", ",")
                                    jebox_5 = jebox_5.Replace(".", ",")
                                    jebox_6 = jebox_6.Replace(".", ",")
                                    jebox_7 = jebox_7.Replace(".", ",")
                                    jebox_8 = jebox_8.Replace(".", ",")
                                    jebox_9 = jebox_9.Replace(".", ",")
                                    jebox_10 = jebox_10.Replace(".", ",")
                                    jebox_11 = jebox_11.Replace(".", ",")
                                    jebox_12 = jebox_12.Replace(".", ",")
                                    jebox_13 = jebox_13.Replace(".", ",")
                                    jebox_14 = jebox_14.Replace(".", ",")
                                    jebox_15 = jebox_15.Replace(".", ",")
                                    jebox_16 = jebox_16.Replace(".", ",")
                                    jebox_17 = jebox_17.Replace(".", ",")
                                    jebox_18 = jebox_18.Replace(".", ",")
                                    jebox_19 = jebox_19.Replace(".", ",")
                                    jebox_20 = jebox_20.Replace(".", ",")
                                    jebox_21 = jebox_21.Replace(".", ",")
                                    jebox_22 = jebox_22.Replace(".", ",")
                                    jebox_23 = jebox_23.Replace(".", ",")
                                    jebox_24 = jebox_24.Replace(".", ",")
                                    jebox_25 = jebox_25.Replace(".", ",")
                                    jebox_26 = jebox_26.Replace(".", ",")
                                    jebox_27 = jebox_27.Replace(".", ",")
                                    jebox_28 = jebox_28.Replace(".", ",")
                                    jebox_29 = jebox_29.Replace(".", ",")
                                End If
                                ' Captured before the label loops below, because those loops
                                ' reuse jebox_0 to jebox_29 for each label and overwrite the
                                ' pipe's own values.
                                Dim oib_cijevi As String = jebox_0
                                ' Slot 5, already rewritten to the current separator. It goes into
                                ' the DN label text.
                                Dim dn_cijevi As String = jebox_4
                                ' Slot 8, rewritten the same way. A stored "0.5" shows as "0,5%"
                                ' in a comma culture.
                                Dim pad_cijevi As String = jebox_7

                                ' Only pipe lines are moved or erased. Other ESScad lines and
                                ' labels are skipped here.
                                If TypeOf ent_l Is Line And jebox_1 = "CIJEV" Then
                                    ' Narrowing assignment. The TypeOf test in the condition above
                                    ' makes sure the entity is a Line.
                                    Dim cijev As Line = ent_l
                                    '------------------------------ kraj cijevi na oknu
                                    If cijev.EndPoint.Y < tocka1_move.Y + 0.06 * br_m And cijev.EndPoint.Y > tocka1_move.Y - 0.06 * br_m Then
                                        ' The test is a square box, strictly inside plus or minus
                                        ' 0.06 times br_m on both axes around the shaft's original
                                        ' position. With br_m = 100 and the shaft at (1000, 2000),
                                        ' an end at (1005, 2003) matches, while one at (1006,
                                        ' 2000) does not.
                                        If cijev.EndPoint.X < tocka1_move.X + 0.06 * br_m And cijev.EndPoint.X > tocka1_move.X - 0.06 * br_m Then
                                            ' The pipe that ended on the deleted shaft now ends
                                            ' on the previous shaft. Its length and label
                                            ' positions change, so its labels are rebuilt below.
                                            cijev.EndPoint = New Point3d(tocka_prije.X, tocka_prije.Y, 0)
                                            ' A nested transaction. Its commit is merged into
                                            ' acTrans, so its changes become final only when the
                                            ' outer transaction commits.
                                            Using acTrans5 As Transaction = acCurDb.TransactionManager.StartTransaction()
                                                ' Read here so that model space can later be opened
                                                ' for write when new labels are added.
                                                Dim acBlkTbl As BlockTable = acTrans5.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                                                Dim acRegAppTbl5 As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                ' The same registration check, repeated inside the
                                                ' nested transaction.
                                                If Not acRegAppTbl5.Has("ESScad") Then
                                                    acRegAppTbl5.UpgradeOpen()
                                                    Dim acRegAppTblRec5 As New RegAppTableRecord
                                                    acRegAppTblRec5.Name = "ESScad"
                                                    acRegAppTbl5.Add(acRegAppTblRec5)
                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec5, True)
                                                End If
                                                ' Filled only when the selection below succeeds.
                                                ' Otherwise it stays empty and the label handling
                                                ' that depends on it never runs.
                                                Dim ids_teksta As New ObjectIdCollection
                                                Dim filter_teksta(5) As TypedValue
                                                filter_teksta.SetValue(New TypedValue(-4, "<or"), 0)
                                                filter_teksta.SetValue(New TypedValue(0, "Line,"), 1)
                                                filter_teksta.SetValue(New TypedValue(0, "Text,"), 2)
                                                filter_teksta.SetValue(New TypedValue(-4, "or>"), 3)
                                                filter_teksta.SetValue(New TypedValue(1001, "ESScad"), 4)
                                                ' Read after the end point was moved. The move does
                                                ' not change the layer, so the same label layer is
                                                ' searched.
                                                filter_teksta.SetValue(New TypedValue(8, cijev.Layer & "_T_CIJEVI"), 5)
                                                Dim filList5 As New SelectionFilter(filter_teksta)
                                                Dim acEdit5 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim result5 As PromptSelectionResult = acEdit5.SelectAll(filList5)
                                                ' All label handling, redraw included, sits inside
                                                ' this test. A pipe with no entities on its label
                                                ' layer keeps its new end point but gets no labels.
                                                If result5.Status = PromptStatus.OK Then
                                                    Dim selectedSS5 As SelectionSet = result5.Value
                                                    ids_teksta = New ObjectIdCollection(selectedSS5.GetObjectIds)
                                                    ' One flag per label kind. Only the kinds that
                                                    ' existed before are redrawn.
                                                    Dim ima_duljinu As Integer = 0
                                                    Dim ima_dn As Integer = 0
                                                    Dim ima_pad As Integer = 0
                                                    Dim ima_lin As Integer = 0
                                                    Dim ima_dn_tekst As Integer = 0
                                                    ' Every ESScad line or text on the label layer is
                                                    ' read. Only those matching this pipe are hidden
                                                    ' below.
                                                    For Each item2 As Object In ids_teksta
                                                        Dim pr_brojac2 As Integer = 0
                                                        ' Opened for write because its Visible flag may
                                                        ' change.
                                                        Dim ent_t As Entity = acTrans5.GetObject(item2, OpenMode.ForWrite)
                                                        Dim acReSulTG5 As ResultBuffer = ent_t.GetXDataForApplication("ESScad")
                                                        ' Leaving here disposes both the nested and the
                                                        ' outer transaction without commit, so the whole
                                                        ' command is discarded.
                                                        If acReSulTG5 Is Nothing Then
                                                            acRegAppTbl5.Dispose()
                                                            acTrans5.Dispose()
                                                            Exit Sub
                                                        End If
                                                        ' Reading a label overwrites jebox_*; the pipe's
                                                        ' values were saved in oib_cijevi, dn_cijevi and
                                                        ' pad_cijevi.
                                                        For Each acTv2 As TypedValue In acReSulTG5
                                                            If pr_brojac2 = 1 Then jebox_0 = acTv2.Value.ToString    'oznaka kanala
                                                            If pr_brojac2 = 2 Then jebox_1 = acTv2.Value.ToString    'naziv iz padajuceg izbornika
                                                            If pr_brojac2 = 3 Then jebox_2 = acTv2.Value.ToString    'tip objekta
                                                            If pr_brojac2 = 4 Then jebox_3 = acTv2.Value.ToString    'naziv objekta
                                                            If pr_brojac2 = 5 Then jebox_4 = acTv2.Value.ToString
                                                            If pr_brojac2 = 6 Then jebox_5 = acTv2.Value.ToString
                                                            If pr_brojac2 = 7 Then jebox_6 = acTv2.Value.ToString
                                                            If pr_brojac2 = 8 Then jebox_7 = acTv2.Value.ToString
                                                            If pr_brojac2 = 9 Then jebox_8 = acTv2.Value.ToString
                                                            If pr_brojac2 = 10 Then jebox_9 = acTv2.Value.ToString
                                                            If pr_brojac2 = 11 Then jebox_10 = acTv2.Value.ToString
                                                            If pr_brojac2 = 12 Then jebox_11 = acTv2.Value.ToString
                                                            If pr_brojac2 = 13 Then jebox_12 = acTv2.Value.ToString
                                                            If pr_brojac2 = 14 Then jebox_13 = acTv2.Value.ToString
                                                            If pr_brojac2 = 15 Then jebox_14 = acTv2.Value.ToString
                                                            If pr_brojac2 = 16 Then jebox_15 = acTv2.Value.ToString
                                                            If pr_brojac2 = 17 Then jebox_16 = acTv2.Value.ToString
                                                            If pr_brojac2 = 18 Then jebox_17 = acTv2.Value.ToString
                                                            If pr_brojac2 = 19 Then jebox_18 = acTv2.Value.ToString
                                                            If pr_brojac2 = 20 Then jebox_19 = acTv2.Value.ToString
                                                            If pr_brojac2 = 21 Then jebox_20 = acTv2.Value.ToString
                                                            If pr_brojac2 = 22 Then jebox_21 = acTv2.Value.ToString
                                                            If pr_brojac2 = 23 Then jebox_22 = acTv2.Value.ToString
                                                            If pr_brojac2 = 24 Then jebox_23 = acTv2.Value.ToString
                                                            If pr_brojac2 = 25 Then jebox_24 = acTv2.Value.ToString
                                                            If pr_brojac2 = 26 Then jebox_25 = acTv2.Value.ToString
                                                            If pr_brojac2 = 27 Then jebox_26 = acTv2.Value.ToString
                                                            If pr_brojac2 = 28 Then jebox_27 = acTv2.Value.ToString
                                                            If pr_brojac2 = 29 Then jebox_28 = acTv2.Value.ToString
                                                            If pr_brojac2 = 30 Then jebox_29 = acTv2.Value.ToString
                                                            pr_brojac2 = pr_brojac2 + 1
                                                        Next
                                                        Dim prprkt_pquur2 As Double = 0.6
                                                        If Mid(prprkt_pquur2.ToString, 2, 1) = "." Then
                                                            jebox_1 = jebox_1.Replace(",", ".")
                                                            jebox_2 = jebox_2.Replace(",", ".")
                                                            jebox_3 = jebox_3.Replace(",", ".")
                                                            jebox_4 = jebox_4.Replace(",", ".")
                                                            jebox_5 = jebox_5.Replace(",", ".")
                                                            jebox_6 = jebox_6.Replace(",", ".")
                                                            jebox_7 = jebox_7.Replace(",", ".")
                                                            jebox_8 = jebox_8.Replace(",", ".")
                                                            jebox_9 = jebox_9.Replace(",", ".")
                                                            jebox_10 = jebox_10.Replace(",", ".")
                                                            jebox_11 = jebox_11.Replace(",", ".")
                                                            jebox_12 = jebox_12.Replace(",", ".")
                                                            jebox_13 = jebox_13.Replace(",", ".")
                                                            jebox_14 = jebox_14.Replace(",", ".")
                                                            jebox_15 = jebox_15.Replace(",", ".")
                                                            jebox_16 = jebox_16.Replace(",", ".")
                                                            jebox_17 = jebox_17.Replace(",", ".")
                                                            jebox_18 = jebox_18.Replace(",", ".")
                                                            jebox_19 = jebox_19.Replace(",", ".")
                                                            jebox_20 = jebox_20.Replace(",", ".")
                                                            jebox_21 = jebox_21.Replace(",", ".")
                                                            jebox_22 = jebox_22.Replace(",", ".")
                                                            jebox_23 = jebox_23.Replace(",", ".")
                                                            jebox_24 = jebox_24.Replace(",", ".")
                                                            jebox_25 = jebox_25.Replace(",", ".")
                                                            jebox_26 = jebox_26.Replace(",", ".")
                                                            jebox_27 = jebox_27.Replace(",", ".")
                                                            jebox_28 = jebox_28.Replace(",", ".")
                                                            jebox_29 = jebox_29.Replace(",", ".")
                                                        End If
                                                        If Mid(prprkt_pquur2.ToString, 2, 1) = "," Then
                                                            jebox_1 = jebox_1.Replace(".", ",")
                                                            jebox_2 = jebox_2.Replace(".", ",")
                                                            jebox_3 = jebox_3.Replace(".", ",")
                                                            jebox_4 = jebox_4.Replace(".", ",")
                                                            jebox_5 = jebox_5.Replace(".", ",")
                                                            jebox_6 = jebox_6.Replace(".", ",")
                                                            jebox_7 = jebox_7.Replace(".", ",")
                                                            jebox_8 = jebox_8.Replace(".", ",")
                                                            jebox_9 = jebox_9.Replace(".", ",")
                                                            jebox_10 = jebox_10.Replace(".", ",")
                                                            jebox_11 = jebox_11.Replace(".", ",")
                                                            jebox_12 = jebox_12.Replace(".", ",")
                                                            jebox_13 = jebox_13.Replace(".", ",")
                                                            jebox_14 = jebox_14.Replace(".", ",")
                                                            jebox_15 = jebox_15.Replace(".", ",")
                                                            jebox_16 = jebox_16.Replace(".", ",")
                                                            jebox_17 = jebox_17.Replace(".", ",")
                                                            jebox_18 = jebox_18.Replace(".", ",")
                                                            jebox_19 = jebox_19.Replace(".", ",")
                                                            jebox_20 = jebox_20.Replace(".", ",")
                                                            jebox_21 = jebox_21.Replace(".", ",")
                                                            jebox_22 = jebox_22.Replace(".", ",")
                                                            jebox_23 = jebox_23.Replace(".", ",")
                                                            jebox_24 = jebox_24.Replace(".", ",")
                                                            jebox_25 = jebox_25.Replace(".", ",")
                                                            jebox_26 = jebox_26.Replace(".", ",")
                                                            jebox_27 = jebox_27.Replace(".", ",")
                                                            jebox_28 = jebox_28.Replace(".", ",")
                                                            jebox_29 = jebox_29.Replace(".", ",")
                                                        End If
                                                        ' Only labels of this pipe (same identifier in slot
                                                        ' 1) are touched. Each kind found is recorded in a
                                                        ' flag so only the kinds that existed are redrawn.
                                                        ' The old labels are hidden, not erased.
                                                        If jebox_1 = "TEKST CIJEVI" Then
                                                            ' Both sides are raw slot-1 text. Neither jebox_0
                                                            ' nor oib_cijevi goes through the separator rewrite,
                                                            ' so they compare as stored.
                                                            If jebox_0 = oib_cijevi Then
                                                                ' Each flag is only ever set to 1. One label of a
                                                                ' kind is enough for that kind to be redrawn, and
                                                                ' several labels of one kind still produce a single
                                                                ' new one.
                                                                If jebox_2 = "DULJINA" Then ima_duljinu = 1
                                                                If jebox_2 = "DN" Then
                                                                    ima_dn = 1
                                                                    If TypeOf ent_t Is DBText Then
                                                                        Dim tekst_dn As DBText = ent_t
                                                                        If Left(tekst_dn.TextString, 2) = "DN" Then ima_dn_tekst = 1
                                                                    End If
                                                                End If
                                                                ' Either marker kind sets the same flag, and that
                                                                ' flag brings back both marker lines.
                                                                If jebox_2 = "LIN1" Or jebox_2 = "LIN2" Then ima_lin = 1
                                                                If jebox_2 = "PAD" Then ima_pad = 1
                                                                ' Hides every label of this pipe whatever its kind,
                                                                ' including kinds no flag records. Only the flagged
                                                                ' kinds are drawn again.
                                                                ent_t.Visible = False
                                                            End If
                                                        End If
                                                    Next

                                                    ' Model space is opened for write because the
                                                    ' rebuilt labels are added to it.
                                                    Dim acBlkTblRec As BlockTableRecord = acTrans5.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                                                    ' Uses the end point already moved to the previous
                                                    ' shaft, so this is the new pipe length.
                                                    Dim dx_c As Double = (cijev.StartPoint.X - cijev.EndPoint.X) ^ 2
                                                    Dim dy_c As Double = (cijev.StartPoint.Y - cijev.EndPoint.Y) ^ 2
                                                    ' Length in drawing units from the already moved end
                                                    ' point, rounded to two decimals.
                                                    Dim duljina_c As Double = Math.Sqrt(dx_c + dy_c)
                                                    ' Rounded in drawing units first. The metre figure
                                                    ' further down is rounded again after dividing by
                                                    ' br_m.
                                                    Dim duljina As Double = Math.Round(duljina_c, 2)
                                                    ' Flattened to 2D so the angle is measured in the XY
                                                    ' plane only.
                                                    Dim tocka_p As New Point2d(cijev.StartPoint.X, cijev.StartPoint.Y)
                                                    Dim tocka_k As New Point2d(cijev.EndPoint.X, cijev.EndPoint.Y)
                                                    ' Direction from start to end, between 0 and a full
                                                    ' turn. It decides the label side and the text
                                                    ' rotation.
                                                    Dim kut As Double = tocka_p.GetVectorTo(tocka_k).Angle
                                                    ' Midpoint, taken at half the rounded length along
                                                    ' kut from the start point.
                                                    Dim sredina As Point3d = PolarPoint(cijev.StartPoint, kut, duljina / 2)
                                                    ' New labels are drawn only when the pipe, in
                                                    ' metres, is at least ESS_N_DULJINA long. A shorter
                                                    ' pipe keeps its old labels hidden and gets no new
                                                    ' ones. With br_m = 100, a length of 250 units
                                                    ' counts as 2.50 m.
                                                    If Math.Round(duljina * 1 / br_m, 2) >= ESS_N_DULJINA Then
                                                        ' The 31 entries follow the layout the read loops
                                                        ' expect. Index 0 is the application name, index 1
                                                        ' the pipe identifier (read back as jebox_0), index
                                                        ' 2 "TEKST CIJEVI" (jebox_1), index 3 the label kind
                                                        ' (jebox_2), and the rest "#". The deletion and
                                                        ' rebuild code finds labels only through this
                                                        ' layout. The array is reused for each label, but
                                                        ' every entry is rewritten each time.
                                                        Dim acTypVal(30) As TypedValue
                                                        ' Directions in the first and last quarter of the
                                                        ' circle keep labels at the pipe's angle. The other
                                                        ' directions use the else branch, which turns the
                                                        ' text by half a turn and mirrors the offsets, so
                                                        ' the labels keep reading the same way.
                                                        If kut >= 0 And kut < 1.57227001136936 Or kut >= 4.71313976837912 And kut < 6.29 Then
                                                            ' With ESS_V_TEKSTA = 1 and br_m = 1, the length
                                                            ' label sits 0.08 to the left of the pipe's
                                                            ' midpoint, bottom-aligned so the text stands above
                                                            ' the pipe. With br_m = 100 the offset is 8.
                                                            Dim tocka_L As Point3d = PolarPoint(sredina, 1.57079633 + kut, 0.16 * br_m / 2 * ESS_V_TEKSTA)
                                                            ' Drawn only if the pipe had a length label before,
                                                            ' as recorded in the flag.
                                                            If ima_duljinu = 1 Then
                                                                ' A fresh text. The old length label stays in the
                                                                ' drawing, hidden, beside it.
                                                                Dim tekst_L As New DBText
                                                                ' Takes the database's current settings. The layer
                                                                ' among them is overwritten a few lines down.
                                                                tekst_L.SetDatabaseDefaults(acCurDb)
                                                                ' With a centre alignment, the text is placed by
                                                                ' AlignmentPoint rather than Position.
                                                                tekst_L.HorizontalMode = TextHorizontalMode.TextCenter
                                                                tekst_L.VerticalMode = TextVerticalMode.TextBottom
                                                                tekst_L.AlignmentPoint = tocka_L
                                                                tekst_L.Rotation = kut
                                                                ' With ESS_V_TEKSTA = 1, text height is 0.18 at br_m
                                                                ' = 1 and 18 at br_m = 100.
                                                                tekst_L.Height = 0.18 * ESS_V_TEKSTA * br_m
                                                                ' A width factor of 0.8 narrows the characters to 80
                                                                ' percent of normal width.
                                                                tekst_L.WidthFactor = 0.8
                                                                ' Length shown in metres with two decimals, e.g.
                                                                ' 1250 units at br_m = 100 gives "L=12.50m".
                                                                Dim duljina_dec As Decimal = CDec(Math.Round(duljina * 1 / br_m, 2))
                                                                ' Format follows the current culture, so 12.5 shows
                                                                ' as "L=12.50m" or "L=12,50m".
                                                                tekst_L.TextString = "L=" & Format(duljina_dec, "0.00") & "m"
                                                                ' This layer exists, because the label loop runs
                                                                ' only when SelectAll found entities on it.
                                                                tekst_L.Layer = cijev.Layer & "_T_CIJEVI"
                                                                ' Appended to model space and then handed to
                                                                ' acTrans5. It is therefore kept or dropped with
                                                                ' that transaction and, through it, with acTrans.
                                                                acBlkTblRec.AppendEntity(tekst_L)
                                                                acTrans5.AddNewlyCreatedDBObject(tekst_L, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "DULJINA"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                ' XData must be assigned after AppendEntity and
                                                                ' AddNewlyCreatedDBObject, and the ESScad name must
                                                                ' already be registered, or the assignment fails.
                                                                tekst_L.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                ' Registered once per pipe identifier. Later labels
                                                                ' of the same pipe find the name and skip the Add.
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                ' Two entries: the application name, which is the
                                                                ' pipe identifier, and the identifier again as a
                                                                ' string.
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                ' Assigning XData replaces only the groups of the
                                                                ' applications named in the buffer. The ESScad group
                                                                ' set just above stays, and a second group named
                                                                ' after the pipe identifier is added. That name has
                                                                ' to be registered first, as done just above.
                                                                tekst_L.XData = acResBuf1
                                                            End If
                                                            ' The DN label goes on the opposite side, 0.12 from
                                                            ' the centre line with ESS_V_TEKSTA = 1 and br_m =
                                                            ' 1, top-aligned so it hangs below the pipe.
                                                            Dim tocka_DN As Point3d = PolarPoint(sredina, -1.57079633 + kut, (0.16 * br_m / 2 + 0.04 * br_m) * ESS_V_TEKSTA)
                                                            ' Drawn only if the pipe had a DN label before.
                                                            If ima_dn = 1 Then
                                                                Dim tekst_DN As New DBText
                                                                tekst_DN.SetDatabaseDefaults(acCurDb)
                                                                tekst_DN.HorizontalMode = TextHorizontalMode.TextCenter
                                                                ' Top alignment puts the text below its anchor
                                                                ' point, on the side away from the length label.
                                                                tekst_DN.VerticalMode = TextVerticalMode.TextTop
                                                                tekst_DN.AlignmentPoint = tocka_DN
                                                                tekst_DN.Rotation = kut
                                                                ' Same height as the length label: 18 units with
                                                                ' br_m = 100 and ESS_V_TEKSTA = 1.
                                                                tekst_DN.Height = 0.18 * ESS_V_TEKSTA * br_m
                                                                tekst_DN.WidthFactor = 0.8
                                                                ' dn_cijevi comes from slot 5 of the pipe, read
                                                                ' before the label loop.
                                                                tekst_DN.TextString = "DN" & dn_cijevi
                                                                tekst_DN.Layer = cijev.Layer & "_T_CIJEVI"
                                                                acBlkTblRec.AppendEntity(tekst_DN)
                                                                acTrans5.AddNewlyCreatedDBObject(tekst_DN, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "DN"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                tekst_DN.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                tekst_DN.XData = acResBuf1
                                                            End If
                                                            ' The slope text point lies 0.08 + 0.3 = 0.38 from
                                                            ' the centre line with ESS_V_TEKSTA = 1 and br_m =
                                                            ' 1, on the same side as the length label.
                                                            Dim tocka_pad As Point3d = PolarPoint(sredina, 1.57079633 + kut, 0.16 * br_m / 2 * ESS_V_TEKSTA + 0.3 * br_m * ESS_V_TEKSTA)
                                                            ' The first marker line starts 0.55 back along the
                                                            ' pipe from the slope text point. It runs 1.05
                                                            ' forward, so it ends 0.50 past that point.
                                                            Dim tocka_lin1 As Point3d = PolarPoint(tocka_pad, -3.1415926535898 + kut, 0.55 * br_m * ESS_V_TEKSTA)
                                                            ' The marker line runs 1.05 times br_m times
                                                            ' ESS_V_TEKSTA along the pipe direction from
                                                            ' tocka_lin1. With br_m = 100 and ESS_V_TEKSTA = 1,
                                                            ' that is 105 units.
                                                            Dim tocka_lin2 As Point3d = PolarPoint(tocka_lin1, 0 + kut, 1.05 * br_m * ESS_V_TEKSTA)
                                                            ' Both marker lines depend on this one flag, set
                                                            ' when either LIN1 or LIN2 existed.
                                                            If ima_lin = 1 Then
                                                                ' Built from the two computed points. Unlike the
                                                                ' texts, it has no alignment to set.
                                                                Dim linija1 As New Line(tocka_lin1, tocka_lin2)
                                                                linija1.SetDatabaseDefaults(acCurDb)
                                                                ' Set visible explicitly. The old markers were
                                                                ' hidden through this same property.
                                                                linija1.Visible = True
                                                                linija1.Layer = cijev.Layer & "_T_CIJEVI"
                                                                acBlkTblRec.AppendEntity(linija1)
                                                                acTrans5.AddNewlyCreatedDBObject(linija1, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "LIN1"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                linija1.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                linija1.XData = acResBuf1
                                                            End If
                                                            ' The short second marker line leaves the end of the
                                                            ' first at 135 degrees from the pipe direction, 0.15
                                                            ' long at unit scale.
                                                            Dim tocka_lin3 As Point3d = PolarPoint(tocka_lin2, kut + 0.785398163 + 1.57079633, 0.15 * br_m * ESS_V_TEKSTA)
                                                            If ima_lin = 1 Then
                                                                ' Runs from the end of the first marker line to the
                                                                ' tick point computed above.
                                                                Dim linija2 As New Line(tocka_lin2, tocka_lin3)
                                                                linija2.SetDatabaseDefaults(acCurDb)
                                                                linija2.Visible = True
                                                                linija2.Layer = cijev.Layer & "_T_CIJEVI"
                                                                acBlkTblRec.AppendEntity(linija2)
                                                                acTrans5.AddNewlyCreatedDBObject(linija2, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "LIN2"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                linija2.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                linija2.XData = acResBuf1
                                                            End If
                                                            Dim tocka_pad1 As Point3d = PolarPoint(sredina, 1.57079633 + kut, 0.16 * br_m / 2 + 0.28 * br_m * ESS_V_TEKSTA)
                                                            ' Drawn only if the pipe had a slope label before.
                                                            If ima_pad = 1 Then
                                                                Dim tekst_pad As New DBText
                                                                tekst_pad.SetDatabaseDefaults(acCurDb)
                                                                tekst_pad.HorizontalMode = TextHorizontalMode.TextCenter
                                                                tekst_pad.VerticalMode = TextVerticalMode.TextBottom
                                                                ' Anchored at tocka_pad, the point the first marker
                                                                ' line was measured from.
                                                                tekst_pad.AlignmentPoint = tocka_pad
                                                                tekst_pad.Rotation = kut
                                                                ' Slightly smaller than the other labels: 15 units
                                                                ' with br_m = 100 and ESS_V_TEKSTA = 1, against 18.
                                                                tekst_pad.Height = 0.15 * ESS_V_TEKSTA * br_m
                                                                tekst_pad.WidthFactor = 0.8
                                                                ' pad_cijevi comes from slot 8 of the pipe, read
                                                                ' before the label loop.
                                                                tekst_pad.TextString = pad_cijevi & "%"
                                                                tekst_pad.Layer = cijev.Layer & "_T_CIJEVI"
                                                                acBlkTblRec.AppendEntity(tekst_pad)
                                                                acTrans5.AddNewlyCreatedDBObject(tekst_pad, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "PAD"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                tekst_pad.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                tekst_pad.XData = acResBuf1
                                                            End If
                                                        Else
                                                            ' Mirrored layout: every offset goes to the other
                                                            ' side of the pipe, and text is turned by half a
                                                            ' turn.
                                                            Dim tocka_L As Point3d = PolarPoint(sredina, -1.57079633 + kut, 0.16 * br_m / 2 * ESS_V_TEKSTA)
                                                            ' Drawn under the same flag as in the other branch;
                                                            ' only placement and rotation differ.
                                                            If ima_duljinu = 1 Then
                                                                Dim tekst_L As New DBText
                                                                tekst_L.SetDatabaseDefaults(acCurDb)
                                                                tekst_L.HorizontalMode = TextHorizontalMode.TextCenter
                                                                ' Still bottom-aligned. With the point on the other
                                                                ' side and the text turned by half a turn, it again
                                                                ' stands clear of the pipe.
                                                                tekst_L.VerticalMode = TextVerticalMode.TextBottom
                                                                tekst_L.AlignmentPoint = tocka_L
                                                                ' Turned by half a turn so the text keeps reading
                                                                ' the same way as in the other branch.
                                                                tekst_L.Rotation = kut - 3.14159265
                                                                tekst_L.Height = 0.18 * ESS_V_TEKSTA * br_m
                                                                tekst_L.WidthFactor = 0.8
                                                                Dim duljina_dec As Decimal = CDec(Math.Round(duljina * 1 / br_m, 2))
                                                                tekst_L.TextString = "L=" & Format(duljina_dec, "0.00") & "m"
                                                                tekst_L.Layer = cijev.Layer & "_T_CIJEVI"
                                                                acBlkTblRec.AppendEntity(tekst_L)
                                                                acTrans5.AddNewlyCreatedDBObject(tekst_L, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "DULJINA"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                tekst_L.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                tekst_L.XData = acResBuf1
                                                            End If
                                                            ' The DN point moves to +90 degrees from the pipe
                                                            ' direction, the side the length label uses in the
                                                            ' other branch.
                                                            Dim tocka_DN As Point3d = PolarPoint(sredina, 1.57079633 + kut, (0.16 * br_m / 2 + 0.04 * br_m) * ESS_V_TEKSTA)
                                                            If ima_dn = 1 Then
                                                                Dim tekst_DN As New DBText
                                                                tekst_DN.SetDatabaseDefaults(acCurDb)
                                                                tekst_DN.HorizontalMode = TextHorizontalMode.TextCenter
                                                                tekst_DN.VerticalMode = TextVerticalMode.TextTop
                                                                tekst_DN.AlignmentPoint = tocka_DN
                                                                ' Example: a pipe pointing along -X has kut equal to
                                                                ' pi. The rotation is then about 0, and the label
                                                                ' reads left to right.
                                                                tekst_DN.Rotation = kut - 3.14159265
                                                                tekst_DN.Height = 0.18 * ESS_V_TEKSTA * br_m
                                                                tekst_DN.WidthFactor = 0.8
                                                                tekst_DN.TextString = "DN" & dn_cijevi
                                                                tekst_DN.Layer = cijev.Layer & "_T_CIJEVI"
                                                                acBlkTblRec.AppendEntity(tekst_DN)
                                                                acTrans5.AddNewlyCreatedDBObject(tekst_DN, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "DN"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                tekst_DN.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                tekst_DN.XData = acResBuf1
                                                            End If
                                                            ' Mirrored slope point: the same distance as in the
                                                            ' other branch, on the -90 degree side.
                                                            Dim tocka_pad As Point3d = PolarPoint(sredina, -1.57079633 + kut, 0.16 * br_m / 2 * ESS_V_TEKSTA + 0.3 * br_m * ESS_V_TEKSTA)
                                                            ' The first marker line starts 0.55 back along the
                                                            ' pipe from the slope text point, as in the other
                                                            ' branch, at the mirrored offset.
                                                            Dim tocka_lin1 As Point3d = PolarPoint(tocka_pad, 3.1415926535898 + kut, 0.55 * br_m * ESS_V_TEKSTA)
                                                            ' Still laid along +kut from tocka_lin1, so in both
                                                            ' branches the line runs in the pipe's own
                                                            ' direction.
                                                            Dim tocka_lin2 As Point3d = PolarPoint(tocka_lin1, 0 + kut, 1.05 * br_m * ESS_V_TEKSTA)
                                                            If ima_lin = 1 Then
                                                                Dim linija1 As New Line(tocka_lin1, tocka_lin2)
                                                                linija1.SetDatabaseDefaults(acCurDb)
                                                                linija1.Visible = True
                                                                linija1.Layer = cijev.Layer & "_T_CIJEVI"
                                                                acBlkTblRec.AppendEntity(linija1)
                                                                acTrans5.AddNewlyCreatedDBObject(linija1, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "LIN1"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                linija1.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                linija1.XData = acResBuf1
                                                            End If
                                                            ' Mirror of the tick in the other branch: 135
                                                            ' degrees on the opposite side of the pipe
                                                            ' direction.
                                                            Dim tocka_lin3 As Point3d = PolarPoint(tocka_lin2, kut - 0.78539816 - 1.57079633, 0.15 * br_m * ESS_V_TEKSTA)
                                                            ' Same flag as the first marker line, so the two
                                                            ' lines are always drawn together or not at all.
                                                            If ima_lin = 1 Then
                                                                Dim linija2 As New Line(tocka_lin2, tocka_lin3)
                                                                linija2.SetDatabaseDefaults(acCurDb)
                                                                linija2.Visible = True
                                                                linija2.Layer = cijev.Layer & "_T_CIJEVI"
                                                                acBlkTblRec.AppendEntity(linija2)
                                                                acTrans5.AddNewlyCreatedDBObject(linija2, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "LIN2"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                linija2.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                linija2.XData = acResBuf1
                                                            End If
                                                            Dim tocka_pad1 As Point3d = PolarPoint(sredina, -1.57079633 + kut, 0.16 * br_m / 2 + 0.28 * br_m * ESS_V_TEKSTA)
                                                            If ima_pad = 1 Then
                                                                Dim tekst_pad As New DBText
                                                                tekst_pad.SetDatabaseDefaults(acCurDb)
                                                                tekst_pad.HorizontalMode = TextHorizontalMode.TextCenter
                                                                tekst_pad.VerticalMode = TextVerticalMode.TextBottom
                                                                tekst_pad.AlignmentPoint = tocka_pad
                                                                ' Turned by half a turn, like the other labels of
                                                                ' this branch.
                                                                tekst_pad.Rotation = kut - 3.14159265
                                                                tekst_pad.Height = 0.15 * ESS_V_TEKSTA * br_m
                                                                tekst_pad.WidthFactor = 0.8
                                                                tekst_pad.TextString = pad_cijevi & "%"
                                                                tekst_pad.Layer = cijev.Layer & "_T_CIJEVI"
                                                                acBlkTblRec.AppendEntity(tekst_pad)
                                                                acTrans5.AddNewlyCreatedDBObject(tekst_pad, True)
                                                                acTypVal.SetValue(New TypedValue(1001, "ESScad"), 0)
                                                                acTypVal.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                acTypVal.SetValue(New TypedValue(1000, "TEKST CIJEVI"), 2)
                                                                acTypVal.SetValue(New TypedValue(1000, "PAD"), 3)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 4)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 5)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 6)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 7)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 8)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 9)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 10)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 11)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 12)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 13)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 14)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 15)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 16)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 17)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 18)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 19)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 20)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 21)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 22)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 23)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 24)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 25)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 26)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 27)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 28)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 29)
                                                                acTypVal.SetValue(New TypedValue(1000, "#"), 30)
                                                                Dim acResBuf As New ResultBuffer(acTypVal)
                                                                tekst_pad.XData = acResBuf
                                                                Dim acRegAppTbl_t As RegAppTable = acTrans5.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                                If Not acRegAppTbl_t.Has(oib_cijevi) Then
                                                                    acRegAppTbl_t.UpgradeOpen()
                                                                    Dim acRegAppTblRec_t As New RegAppTableRecord
                                                                    acRegAppTblRec_t.Name = oib_cijevi
                                                                    acRegAppTbl_t.Add(acRegAppTblRec_t)
                                                                    acTrans5.AddNewlyCreatedDBObject(acRegAppTblRec_t, True)
                                                                End If
                                                                Dim acTypVal1(1) As TypedValue
                                                                acTypVal1.SetValue(New TypedValue(1001, oib_cijevi), 0)
                                                                acTypVal1.SetValue(New TypedValue(1000, oib_cijevi), 1)
                                                                Dim acResBuf1 As New ResultBuffer(acTypVal1)
                                                                tekst_pad.XData = acResBuf1
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                                ' Ends the nested transaction for this pipe. The
                                                ' next pipe in the loop starts its own.
                                                acTrans5.Commit()
                                                acTrans5.Dispose()
                                            End Using
                                        End If
                                    End If

                                    '------------------------------ pocetak cijevi na oknu
                                    If cijev.StartPoint.Y < tocka1_move.Y + 0.06 * br_m And cijev.StartPoint.Y > tocka1_move.Y - 0.06 * br_m Then
                                        ' Tested after the end-point block, on the start point as
                                        ' stored. A pipe with both ends inside the box is first
                                        ' reconnected, and relabelled where it had labels, then
                                        ' erased here.
                                        If cijev.StartPoint.X < tocka1_move.X + 0.06 * br_m And cijev.StartPoint.X > tocka1_move.X - 0.06 * br_m Then
                                            ' A pipe that started on the deleted shaft is erased
                                            ' after its labels are hidden. Its identifier is
                                            ' kept in plotka_b0 before the label loop below
                                            ' overwrites jebox_0.
                                            cijev.StartPoint = New Point3d(vrati_tocku_move.X, vrati_tocku_move.Y, 0)
                                            plotka_b0 = jebox_0
                                            ' A nested transaction like the one above; its
                                            ' changes depend on the outer commit.
                                            Using acTrans6 As Transaction = acCurDb.TransactionManager.StartTransaction()
                                                Dim acBlkTbl As BlockTable = acTrans6.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                                                Dim acRegAppTbl6 As RegAppTable = acTrans6.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                                                ' The same registration check, now inside acTrans6.
                                                If Not acRegAppTbl6.Has("ESScad") Then
                                                    acRegAppTbl6.UpgradeOpen()
                                                    Dim acRegAppTblRec6 As New RegAppTableRecord
                                                    acRegAppTblRec6.Name = "ESScad"
                                                    acRegAppTbl6.Add(acRegAppTblRec6)
                                                    acTrans6.AddNewlyCreatedDBObject(acRegAppTblRec6, True)
                                                End If
                                                Dim ids_teksta As New ObjectIdCollection
                                                Dim filter_teksta(5) As TypedValue
                                                filter_teksta.SetValue(New TypedValue(-4, "<or"), 0)
                                                filter_teksta.SetValue(New TypedValue(0, "Line,"), 1)
                                                filter_teksta.SetValue(New TypedValue(0, "Text,"), 2)
                                                filter_teksta.SetValue(New TypedValue(-4, "or>"), 3)
                                                filter_teksta.SetValue(New TypedValue(1001, "ESScad"), 4)
                                                ' The same label layer search as in the end-point
                                                ' case.
                                                filter_teksta.SetValue(New TypedValue(8, cijev.Layer & "_T_CIJEVI"), 5)
                                                Dim filList6 As New SelectionFilter(filter_teksta)
                                                Dim acEdit6 As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim result6 As PromptSelectionResult = acEdit6.SelectAll(filList6)
                                                ' With no label found, the hiding loop is skipped,
                                                ' but the pipe is still erased below.
                                                If result6.Status = PromptStatus.OK Then
                                                    Dim selectedSS6 As SelectionSet = result6.Value
                                                    ids_teksta = New ObjectIdCollection(selectedSS6.GetObjectIds)
                                                    For Each item2 As Object In ids_teksta
                                                        Dim pr_brojac2 As Integer = 0
                                                        ' Opened for write because its Visible flag may
                                                        ' change.
                                                        Dim ent_t As Entity = acTrans6.GetObject(item2, OpenMode.ForWrite)
                                                        Dim acReSulTG6 As ResultBuffer = ent_t.GetXDataForApplication("ESScad")
                                                        ' A label without ESScad XData ends the whole
                                                        ' command without commit.
                                                        If acReSulTG6 Is Nothing Then
                                                            ' acTrans6 is disposed without commit, then the
                                                            ' outer Using disposes acTrans, and the whole
                                                            ' command is rolled back.
                                                            acRegAppTbl6.Dispose()
                                                            acTrans6.Dispose()
                                                            Exit Sub
                                                        End If
                                                        ' Reading these labels overwrites jebox_0, which is
                                                        ' why plotka_b0 was saved before this loop.
                                                        For Each acTv2 As TypedValue In acReSulTG6
                                                            If pr_brojac2 = 1 Then jebox_0 = acTv2.Value.ToString    'oznaka kanala
                                                            If pr_brojac2 = 2 Then jebox_1 = acTv2.Value.ToString    'naziv iz padajuceg izbornika
                                                            If pr_brojac2 = 3 Then jebox_2 = acTv2.Value.ToString    'tip objekta
                                                            If pr_brojac2 = 4 Then jebox_3 = acTv2.Value.ToString    'naziv objekta
                                                            If pr_brojac2 = 5 Then jebox_4 = acTv2.Value.ToString
                                                            If pr_brojac2 = 6 Then jebox_5 = acTv2.Value.ToString
                                                            If pr_brojac2 = 7 Then jebox_6 = acTv2.Value.ToString
                                                            If pr_brojac2 = 8 Then jebox_7 = acTv2.Value.ToString
                                                            If pr_brojac2 = 9 Then jebox_8 = acTv2.Value.ToString
                                                            If pr_brojac2 = 10 Then jebox_9 = acTv2.Value.ToString
                                                            If pr_brojac2 = 11 Then jebox_10 = acTv2.Value.ToString
                                                            If pr_brojac2 = 12 Then jebox_11 = acTv2.Value.ToString
                                                            If pr_brojac2 = 13 Then jebox_12 = acTv2.Value.ToString
                                                            If pr_brojac2 = 14 Then jebox_13 = acTv2.Value.ToString
                                                            If pr_brojac2 = 15 Then jebox_14 = acTv2.Value.ToString
                                                            If pr_brojac2 = 16 Then jebox_15 = acTv2.Value.ToString
                                                            If pr_brojac2 = 17 Then jebox_16 = acTv2.Value.ToString
                                                            If pr_brojac2 = 18 Then jebox_17 = acTv2.Value.ToString
                                                            If pr_brojac2 = 19 Then jebox_18 = acTv2.Value.ToString
                                                            If pr_brojac2 = 20 Then jebox_19 = acTv2.Value.ToString
                                                            If pr_brojac2 = 21 Then jebox_20 = acTv2.Value.ToString
                                                            If pr_brojac2 = 22 Then jebox_21 = acTv2.Value.ToString
                                                            If pr_brojac2 = 23 Then jebox_22 = acTv2.Value.ToString
                                                            If pr_brojac2 = 24 Then jebox_23 = acTv2.Value.ToString
                                                            If pr_brojac2 = 25 Then jebox_24 = acTv2.Value.ToString
                                                            If pr_brojac2 = 26 Then jebox_25 = acTv2.Value.ToString
                                                            If pr_brojac2 = 27 Then jebox_26 = acTv2.Value.ToString
                                                            If pr_brojac2 = 28 Then jebox_27 = acTv2.Value.ToString
                                                            If pr_brojac2 = 29 Then jebox_28 = acTv2.Value.ToString
                                                            If pr_brojac2 = 30 Then jebox_29 = acTv2.Value.ToString
                                                            pr_brojac2 = pr_brojac2 + 1
                                                        Next
                                                        Dim prprkt_pquur2 As Double = 0.6
                                                        If Mid(prprkt_pquur2.ToString, 2, 1) = "." Then
                                                            jebox_1 = jebox_1.Replace(",", ".")
                                                            jebox_2 = jebox_2.Replace(",", ".")
                                                            jebox_3 = jebox_3.Replace(",", ".")
                                                            jebox_4 = jebox_4.Replace(",", ".")
                                                            jebox_5 = jebox_5.Replace(",", ".")
                                                            jebox_6 = jebox_6.Replace(",", ".")
                                                            jebox_7 = jebox_7.Replace(",", ".")
                                                            jebox_8 = jebox_8.Replace(",", ".")
                                                            jebox_9 = jebox_9.Replace(",", ".")
                                                            jebox_10 = jebox_10.Replace(",", ".")
                                                            jebox_11 = jebox_11.Replace(",", ".")
                                                            jebox_12 = jebox_12.Replace(",", ".")
                                                            jebox_13 = jebox_13.Replace(",", ".")
                                                            jebox_14 = jebox_14.Replace(",", ".")
                                                            jebox_15 = jebox_15.Replace(",", ".")
                                                            jebox_16 = jebox_16.Replace(",", ".")
                                                            jebox_17 = jebox_17.Replace(",", ".")
                                                            jebox_18 = jebox_18.Replace(",", ".")
                                                            jebox_19 = jebox_19.Replace(",", ".")
                                                            jebox_20 = jebox_20.Replace(",", ".")
                                                            jebox_21 = jebox_21.Replace(",", ".")
                                                            jebox_22 = jebox_22.Replace(",", ".")
                                                            jebox_23 = jebox_23.Replace(",", ".")
                                                            jebox_24 = jebox_24.Replace(",", ".")
                                                            jebox_25 = jebox_25.Replace(",", ".")
                                                            jebox_26 = jebox_26.Replace(",", ".")
                                                            jebox_27 = jebox_27.Replace(",", ".")
                                                            jebox_28 = jebox_28.Replace(",", ".")
                                                            jebox_29 = jebox_29.Replace(",", ".")
                                                        End If
                                                        If Mid(prprkt_pquur2.ToString, 2, 1) = "," Then
                                                            jebox_1 = jebox_1.Replace(".", ",")
                                                            jebox_2 = jebox_2.Replace(".", ",")
                                                            jebox_3 = jebox_3.Replace(".", ",")
                                                            jebox_4 = jebox_4.Replace(".", ",")
                                                            jebox_5 = jebox_5.Replace(".", ",")
                                                            jebox_6 = jebox_6.Replace(".", ",")
                                                            jebox_7 = jebox_7.Replace(".", ",")
                                                            jebox_8 = jebox_8.Replace(".", ",")
                                                            jebox_9 = jebox_9.Replace(".", ",")
                                                            jebox_10 = jebox_10.Replace(".", ",")
                                                            jebox_11 = jebox_11.Replace(".", ",")
                                                            jebox_12 = jebox_12.Replace(".", ",")
                                                            jebox_13 = jebox_13.Replace(".", ",")
                                                            jebox_14 = jebox_14.Replace(".", ",")
                                                            jebox_15 = jebox_15.Replace(".", ",")
                                                            jebox_16 = jebox_16.Replace(".", ",")
                                                            jebox_17 = jebox_17.Replace(".", ",")
                                                            jebox_18 = jebox_18.Replace(".", ",")
                                                            jebox_19 = jebox_19.Replace(".", ",")
                                                            jebox_20 = jebox_20.Replace(".", ",")
                                                            jebox_21 = jebox_21.Replace(".", ",")
                                                            jebox_22 = jebox_22.Replace(".", ",")
                                                            jebox_23 = jebox_23.Replace(".", ",")
                                                            jebox_24 = jebox_24.Replace(".", ",")
                                                            jebox_25 = jebox_25.Replace(".", ",")
                                                            jebox_26 = jebox_26.Replace(".", ",")
                                                            jebox_27 = jebox_27.Replace(".", ",")
                                                            jebox_28 = jebox_28.Replace(".", ",")
                                                            jebox_29 = jebox_29.Replace(".", ",")
                                                        End If
                                                        ' The labels of the pipe being erased are hidden,
                                                        ' not erased.
                                                        If jebox_1 = "TEKST CIJEVI" Then
                                                            If jebox_0 = oib_cijevi Then ent_t.Visible = False
                                                        End If
                                                    Next
                                                End If
                                                ' Makes the hidden flags part of acTrans. They
                                                ' become final only with the outer Commit.
                                                acTrans6.Commit()
                                                acTrans6.Dispose()
                                            End Using
                                            ' Erased after its labels were hidden, through
                                            ' acTrans, in which it was opened for write.
                                            cijev.Erase()
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' oznaka_kanala_k is whatever the chainage step last assigned. The
                        ' shaft's label text is removed while the block still exists; the
                        ' block is erased only on the next line.
                        crtanje_uzduznog_module.brisanje_TEKST_RO("ESS_KANAL_" & oznaka_kanala_k, oib_okna, jedinica_mjere)
                        ' The shaft is erased only after the chainage walk and label updates,
                        ' which look it up by identifier.
                        blok_u.Erase()
                        ' plotka_b0 holds the identifier of the last pipe erased as starting
                        ' on the shaft. It stays "" when none was found.
                        crtanje_uzduznog_module.brisanje_oiba_iz_kruga(plotka_b0, oznaka_kanala)
                        ' The shaft's own identifier is removed after the pipe's, with the channel
                        ' taken from the block layer.
                        crtanje_uzduznog_module.brisanje_oiba_iz_kruga(oib_okna, oznaka_kanala)
                        ' Called after both removals and after the block is erased, with the same
                        ' identifier and channel.
                        ess_v20_1.Class1.ESSULT15(oib_okna, oznaka_kanala)
                        ' The identifier list of the channel after the shaft has been removed
                        ' from it.
                        Dim oibovi As String = oibovi_postojeceg_kanala("ESS_KANAL_" & oznaka_kanala)
                        ' oibovi_str(0), the first identifier left on the channel, is what the
                        ' cleanup below receives.
                        Dim oibovi_str() As String = oibovi.Split(";"c)
                        ' A channel whose identifier list splits into fewer than three parts
                        ' (e.g. "A;B", UBound 1) goes through the reconnect and option cleanup
                        ' below.
                        If UBound(oibovi_str) < 2 Then
                            ' Called with the channel tag only, before the first-identifier check
                            ' on the next line.
                            brisanje_kruga_kanala_rekonekt(oznaka_kanala)
                            provjera_podatka_22_i_brisanje_raz_opcije(oibovi_str(0), oznaka_kanala)
                        End If

                        '------------------------------------------ ponovno crtanje uzduznih profila
                        If InStr(1, kanali_okna, ";") = 0 Then
                            ' The same tag as in the chainage walk. Profiles are redrawn only for
                            ' this channel's pointer blocks.
                            oznaka_kanala_k = kanali_okna
                            Dim pointer_ids As New ObjectIdCollection
                            Dim filter_pointer(2) As TypedValue
                            ' Profile anchor blocks are found by block name, by XData
                            ' application "ESS_KANAL_<channel>_N", and by channel layer. Each
                            ' one found has its profile cleared and redrawn.
                            filter_pointer.SetValue(New TypedValue(2, "ESSO_POINTER"), 0)
                            ' For channel "K1" this is the application "ESS_KANAL_K1_N". Blocks
                            ' lacking that XData are not selected.
                            filter_pointer.SetValue(New TypedValue(1001, "ESS_KANAL_" & oznaka_kanala_k & "_N"), 1)
                            filter_pointer.SetValue(New TypedValue(8, "ESS_KANAL_" & oznaka_kanala_k), 2)
                            Dim filList_p As New SelectionFilter(filter_pointer)
                            Dim acEdit_p As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            Dim result_p As PromptSelectionResult = acEdit_p.SelectAll(filList_p)
                            ' When no pointer block is found, no profile is redrawn, and the
                            ' commit still follows.
                            If result_p.Status = PromptStatus.OK Then
                                Dim selectedSS_p As SelectionSet = result_p.Value
                                pointer_ids = New ObjectIdCollection(selectedSS_p.GetObjectIds)
                                ' Each pointer found gets its own clear and redraw. With two
                                ' pointers on the channel, the profile is cleared and drawn twice.
                                For Each item3 As Object In pointer_ids
                                    ' Opened for read only; the anchor blocks are not changed,
                                    ' only their position and XData are read.
                                    Dim ent_p As Entity = acTrans.GetObject(item3, OpenMode.ForRead)
                                    ' The filter selects by block name, so every hit is a
                                    ' block reference.
                                    Dim blok_p As BlockReference = ent_p
                                    ' Defaults for any slot the pointer's buffer does not reach.
                                    ' podatak5_p and podatak2_p are text and are converted at the
                                    ' call below.
                                    Dim podatak5_p As String = "3"
                                    Dim podatak1_p As String = "0"
                                    Dim podatak3_p As String = "0.1"
                                    Dim podatak2_p As String = "1"
                                    Dim podatak6_p As String = "0"
                                    ' Colour 8 is the fallback when slot 6 is empty, "0" or
                                    ' absent.
                                    Dim broj_boje As Integer = 8
                                    Dim pr_brojac1 As Integer = 0
                                    ' Slot 2 is the scale, slot 3 a decimal value normalised
                                    ' to the current separator, slot 5 an integer, and slot 6
                                    ' the colour. Missing slots keep the defaults "1", "0.1",
                                    ' "3" and colour 8.
                                    Dim acReSulTG_p As ResultBuffer = ent_p.GetXDataForApplication("ESS_KANAL_" & oznaka_kanala_k & "_N")
                                    ' A pointer without this XData is skipped, and the loop moves
                                    ' on to the next one.
                                    If acReSulTG_p Is Nothing Then
                                    Else
                                        For Each acTv1 As TypedValue In acReSulTG_p
                                            If pr_brojac1 = 1 Then podatak1_p = acTv1.Value.ToString
                                            ' CDbl checks that the value is numeric; the string
                                            ' is stored back in the current culture.
                                            If pr_brojac1 = 2 Then podatak2_p = CDbl(acTv1.Value.ToString)
                                            ' Example: a stored "0.05" becomes "0,05" in a comma
                                            ' culture, so CDbl at the call reads 0.05.
                                            If pr_brojac1 = 3 Then
                                                podatak3_p = acTv1.Value.ToString
                                                Dim prprkt_pquur1 As Double = 0.6
                                                If Mid(prprkt_pquur1.ToString, 2, 1) = "," Then podatak3_p = podatak3_p.Replace(".", ",")
                                                If Mid(prprkt_pquur1.ToString, 2, 1) = "." Then podatak3_p = podatak3_p.Replace(",", ".")
                                            End If
                                            ' Converted with CDbl and then stored as text. CInt at
                                            ' the call rounds halves to even, so 2.5 ends up as 2
                                            ' and 3.5 as 4.
                                            If pr_brojac1 = 5 Then podatak5_p = CDbl(acTv1.Value.ToString)
                                            ' Kept as text so the empty and "0" checks below run
                                            ' before any conversion.
                                            If pr_brojac1 = 6 Then podatak6_p = acTv1.Value.ToString
                                            pr_brojac1 = pr_brojac1 + 1
                                        Next
                                        ' An empty or "0" colour value falls back to colour 8.
                                        If podatak6_p = "" Or podatak6_p = "0" Then
                                            broj_boje = 8
                                        Else
                                            ' A colour written as "7" gives colour index 7. CInt
                                            ' rounds any fraction to the nearest integer.
                                            broj_boje = CInt(podatak6_p)
                                        End If
                                        ' Set before the redraw calls that follow; keep this
                                        ' order.
                                        crtanje_uzduznog_module.vrati_tocku_uzduzni = blok_p.Position
                                        ' The right part of the profile is cleared before
                                        ' farbaj_uzduzni draws it again.
                                        crtanje_uzduznog_module.brisi_desni_dio_uzduznog("ESS_KANAL_" & oznaka_kanala_k)
                                        ' The channel tag goes into this field between clearing
                                        ' the old profile and drawing the new one.
                                        crtanje_uzduznog_module.c_uzduznog_br_kanala = oznaka_kanala_k
                                        ' Arguments: the channel layer name, slot 2 as text, slot
                                        ' 3 as a Double, slot 5 as an Integer and the colour
                                        ' index.
                                        crtanje_uzduznog_module.farbaj_uzduzni("ESS_KANAL_" & oznaka_kanala_k, podatak2_p, CDbl(podatak3_p), CInt(podatak5_p), broj_boje)
                                    End If
                                Next
                            End If
                        Else
                            Dim kanali_str() As String = kanali_okna.Split(";"c)
                            ' One redraw pass per listed channel, each with its own pointer
                            ' search.
                            For i_k As Integer = 0 To UBound(kanali_str)
                                ' Overwrites oznaka_kanala_k for each channel, so after the loop
                                ' it holds the last one.
                                oznaka_kanala_k = kanali_str(i_k)
                                Dim pointer_ids As New ObjectIdCollection
                                Dim filter_pointer(2) As TypedValue
                                filter_pointer.SetValue(New TypedValue(2, "ESSO_POINTER"), 0)
                                filter_pointer.SetValue(New TypedValue(1001, "ESS_KANAL_" & oznaka_kanala_k & "_N"), 1)
                                filter_pointer.SetValue(New TypedValue(8, "ESS_KANAL_" & oznaka_kanala_k), 2)
                                Dim filList_p As New SelectionFilter(filter_pointer)
                                Dim acEdit_p As Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim result_p As PromptSelectionResult = acEdit_p.SelectAll(filList_p)
                                If result_p.Status = PromptStatus.OK Then
                                    Dim selectedSS_p As SelectionSet = result_p.Value
                                    pointer_ids = New ObjectIdCollection(selectedSS_p.GetObjectIds)
                                    For Each item3 As Object In pointer_ids
                                        Dim ent_p As Entity = acTrans.GetObject(item3, OpenMode.ForRead)
                                        Dim blok_p As BlockReference = ent_p
                                        Dim podatak5_p As String = "3"
                                        Dim podatak1_p As String = "0"
                                        Dim podatak3_p As String = "0.1"
                                        Dim podatak2_p As String = "1"
                                        Dim podatak6_p As String = "0"
                                        Dim broj_boje As Integer = 8
                                        Dim pr_brojac1 As Integer = 0
                                        Dim acReSulTG_p As ResultBuffer = ent_p.GetXDataForApplication("ESS_KANAL_" & oznaka_kanala_k & "_N")
                                        ' A pointer without its XData ends the redraw of all
                                        ' remaining pointers and channels and jumps straight
                                        ' to the commit. In the single-channel branch above,
                                        ' only that pointer is skipped.
                                        If acReSulTG_p Is Nothing Then GoTo kraj_okna
                                        For Each acTv1 As TypedValue In acReSulTG_p
                                            If pr_brojac1 = 1 Then podatak1_p = acTv1.Value.ToString
                                            If pr_brojac1 = 2 Then podatak2_p = CDbl(acTv1.Value.ToString)
                                            If pr_brojac1 = 3 Then
                                                podatak3_p = acTv1.Value.ToString
                                                Dim prprkt_pquur1 As Double = 0.6
                                                If Mid(prprkt_pquur1.ToString, 2, 1) = "," Then podatak3_p = podatak3_p.Replace(".", ",")
                                                If Mid(prprkt_pquur1.ToString, 2, 1) = "." Then podatak3_p = podatak3_p.Replace(",", ".")
                                            End If
                                            If pr_brojac1 = 5 Then podatak5_p = CDbl(acTv1.Value.ToString)
                                            If pr_brojac1 = 6 Then podatak6_p = acTv1.Value.ToString
                                            pr_brojac1 = pr_brojac1 + 1
                                        Next
                                        If podatak6_p = "" Or podatak6_p = "0" Then
                                            broj_boje = 8
                                        Else
                                            broj_boje = CInt(podatak6_p)
                                        End If
                                        crtanje_uzduznog_module.vrati_tocku_uzduzni = blok_p.Position
                                        crtanje_uzduznog_module.brisi_desni_dio_uzduznog("ESS_KANAL_" & oznaka_kanala_k)
                                        crtanje_uzduznog_module.c_uzduznog_br_kanala = oznaka_kanala_k
                                        crtanje_uzduznog_module.farbaj_uzduzni("ESS_KANAL_" & oznaka_kanala_k, podatak2_p, CDbl(podatak3_p), CInt(podatak5_p), broj_boje)
                                    Next
                                End If
                            Next
                        End If
' Every path through the shaft branch that does not exit early ends here and commits.
kraj_okna:
                    End If
                    ' Commits the outer transaction, and with it the nested ones committed
                    ' above.
                    acTrans.Commit()
                    ' Ends the transaction before the regeneration that follows End Using.
                    acTrans.Dispose()
                End Using
                ' Regenerates after the commit so that hidden labels, moved pipes and new
                ' labels show.
                Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.Regen()
            ' Escape at the pick prompt. Nothing has been opened yet, so returning needs no
            ' cleanup.
            Case PromptStatus.Cancel
                Exit Sub
            ' An error status from GetEntity also returns at once, with nothing opened.
            Case PromptStatus.Error
                Exit Sub
        End Select
    End Sub

End Module
