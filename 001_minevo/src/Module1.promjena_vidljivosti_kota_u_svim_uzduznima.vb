Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Partial Module Module1

    ''' <summary>
    ''' ENGLISH: shows or hides the dimension labels of one channel, or of each channel in a
    ''' ';'-separated list, in the longitudinal sections. oib_p identifies the item: it is matched
    ''' against item 1 of each label's xdata and looked up in the list stored on the channel's
    ''' circle. The function returns False if a selected circle has no xdata for its app. Every
    ''' other exit returns Nothing, because no value is assigned.
    ''' </summary>
    Public Function promjena_vidljivosti_kota_u_svim_uzduznima(ByVal oib_p As String, ByVal podatak22 As String, ByVal podatak30 As String)
        ' ENLGISH: remove csanal dimesnions from the Long section
        ' HRVATSKI: uklanja kote cjevovoda u uzdužnim presjecima
        Dim db As Database
        ' ent holds each label during the second pass and ent2 holds each circle during the first.
        ' Both are reassigned for every selected id, so neither carries anything from one entity
        ' to the next.
        Dim ent As Entity
        Dim ent2 As Entity
        Dim acDoc As Document
        Dim acTrans As Transaction
        ' acTrans covers the circle pass and acTrans2 covers the label pass. One is committed and
        ' disposed before the other starts, so the two are never open at the same time.
        Dim acTrans2 As Transaction
        Dim ed As Editor
        Dim sf As SelectionFilter
        Dim sf2 As SelectionFilter
        ' sres and sres2 hold the outcomes of the two SelectAll calls. Their Value is read only
        ' after the status has been checked as OK.
        Dim sres, sres2 As PromptSelectionResult
        Dim tv(), tv2() As TypedValue
        Dim xVal, xVal2 As ResultBuffer
        ' This collection is rebuilt before each selection in both passes, so it only ever holds
        ' the ids of the current selection.
        Dim ids As ObjectIdCollection
        Dim selSet, selSet2 As SelectionSet
        Dim i As Integer
        ' podatak_jedan and podatak_dva are assigned only inside the item loop, and only when
        ' positions 1 and 2 exist. They are not cleared between labels, so a label whose buffer
        ' has fewer than three items is compared using the values read from the label before it.
        Dim podatak_jedan As String
        Dim podatak_dva As String
        ' This is set to 0 at the start of the call and again for each channel in a list. The
        ' lookup only writes it when oib_p matches a list entry, so if oib_p is absent from the
        ' list, the index stays 0.
        Dim daliimajos As Integer
        Dim broj_linije As String
        Dim tip_objekta As String
        Dim koljeno As String
        Dim ispisi_ovo As String
        ' In the single-channel branch, niz holds the circle's list split at ';'. In the list
        ' branch, it holds the channel suffixes taken from podatak22 and stays fixed while those
        ' channels are walked.
        Dim niz As String()
        ' niz2 is used only in the list branch, for the circle's list. This keeps that split from
        ' overwriting niz, which the outer channel loop is still indexing through brojac.
        Dim niz2 As String()
        ' brojac is the index of the current channel suffix in niz. It runs from 0 to UBound, so
        ' "3;7" gives the two passes 0 and 1.
        Dim brojac As Integer
        ' These empty defaults are what the bend logic sees when no circle supplies a list. With
        ' no ';' present, the position rules are skipped.
        koljeno = ""
        broj_linije = ""
        tip_objekta = "RO"
        ispisi_ovo = ""
        daliimajos = 0

        ' Only whether podatak30 contains ';' matters. With one it is handled as a bend (KOLJENO),
        ' otherwise as a single pipe (RO). InStr returns 0 when the character is absent.
        If InStr(1, podatak30, ";", CompareMethod.Binary) = 0 Then
            tip_objekta = "RO"
        Else
            tip_objekta = "KOLJENO"
        End If

        ' Without ';', podatak22 is one channel suffix and is used directly. Otherwise the Else
        ' branch splits it and repeats both passes for each channel.
        If InStr(1, podatak22, ";", CompareMethod.Binary) = 0 Then
            ' ako je RO jedan
            acDoc = Application.DocumentManager.MdiActiveDocument
            ' Both passes use the database of the document that is active when this branch runs.
            ' db is kept so the second transaction opens on the same drawing.
            db = acDoc.Database
            ' This first transaction exists only to open the matching circles and read their
            ' xdata. Nothing on the circles is modified.
            acTrans = db.TransactionManager.StartTransaction()
            Try

                ispisi_ovo = ""
                ' The collection is emptied here, so ids left over from an earlier call or pass
                ' never reach the loop below.
                ids = New ObjectIdCollection
                ' The filter has two entries, entity type and app name, and both must match.
                tv = New TypedValue(1) {}
                ' DxfCode.Start filters on entity type. Combined with the app-name entry, it
                ' restricts the selection to circles that carry xdata registered for this channel.
                tv.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                ' App names are built from the suffix. For example, "7" gives "ESScad_KANAL7" for
                ' the circle and "ESS_KANAL_7_P" for the labels. The two names differ in form: the
                ' label name has an underscore before the suffix and "_P" after it.
                tv.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & podatak22), 1)
                sf = New SelectionFilter(tv)
                ' SelectAll searches the whole drawing with the filter and does not prompt the
                ' user, so the result does not depend on what is currently picked on screen.
                ed = Application.DocumentManager.MdiActiveDocument.Editor
                ' When nothing matches, the status is not OK, the block is skipped and ispisi_ovo
                ' stays empty.
                sres = ed.SelectAll(sf)
                If sres.Status = Bricscad.EditorInput.PromptStatus.OK Then
                    ' The selection set is turned into an ObjectIdCollection so each circle can be
                    ' opened by id inside acTrans.
                    selSet = sres.Value
                    ids = New ObjectIdCollection(selSet.GetObjectIds)
                    For Each id As ObjectId In ids
                        ' Each circle is opened through acTrans, so the object is valid only until
                        ' that transaction is disposed below.
                        ent2 = acTrans.GetObject(id, OpenMode.ForWrite)
                        i = 0
                        ' If no xdata comes back, the function returns False and the label pass is
                        ' never reached.
                        xVal = ent2.GetXDataForApplication("ESScad_KANAL" & podatak22)
                        If xVal Is Nothing Then
                            acTrans.Dispose()
                            promjena_vidljivosti_kota_u_svim_uzduznima = False
                            Exit Function
                        End If

                        ' k is restarted for each circle, so position 1 is always counted from the
                        ' start of that circle's own buffer.
                        Dim k As Integer = 0
                        ' Item 0 of the buffer is the app name, so k = 1 is the first value after
                        ' it: the ';'-separated list searched later. When several circles match,
                        ' each one overwrites ispisi_ovo and the last one read is used.
                        For Each tvRef As TypedValue In xVal
                            ' If a buffer has only the app name and no item at position 1,
                            ' ispisi_ovo keeps its previous value. For a single pipe this list is
                            ' never consulted, because only the bend branch reads ispisi_ovo.
                            If k = 1 Then ispisi_ovo = tvRef.Value.ToString()

                            k = k + 1

                        Next
                    Next

                End If
                ' The first pass only reads the circle's list. It is committed and closed before
                ' the label pass opens its own transaction.
                acTrans.Commit()
                ' By this point the list has been copied into the string ispisi_ovo, so the label
                ' pass does not need the circle objects.
                acTrans.Dispose()

            Finally
                ' The Finally block runs on every way out of the Try, including Exit Function and
                ' an exception. The transaction is therefore disposed even when Commit was not
                ' reached.
                If acTrans IsNot Nothing Then
                    acTrans.Dispose


                End If
            End Try

            ' ako nema nista, znaci da nije u pitanju
            ' ako ima, onda je u pitanju!

            acTrans2 = db.TransactionManager.StartTransaction()
            ' The label pass has its own Try/Finally. Its acTrans2 is disposed the same way
            ' whether the loop finishes, exits early or throws.
            Try

                ' The id collection is reset so the label loop does not see circle ids left over
                ' from the first pass.
                ids = New ObjectIdCollection
                ' There are six slots: the opening and closing operators, three entity types and
                ' the app name. Adding a type means enlarging the array by one.
                tv2 = New TypedValue(5) {}
                ' Top-level filter entries are combined with AND. The "<or ... or>" group accepts
                ' a line, a block reference or a text, and the entity must also carry xdata under
                ' the label app name.
                tv2.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
                ' The three type entries sit inside the OR group, so an entity needs to match only
                ' one of them. The app-name entry outside the group must still match as well.
                tv2.SetValue(New TypedValue(DxfCode.Start, "Line,"), 1)
                tv2.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 2)
                tv2.SetValue(New TypedValue(DxfCode.Start, "Text,"), 3)

                tv2.SetValue(New TypedValue(DxfCode.Operator, "or>"), 4)
                ' This suffix must match the one used for the circle. A label carrying only a
                ' differently built app name is never selected.
                tv2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 5)
                sf2 = New SelectionFilter(tv2)
                ed = Application.DocumentManager.MdiActiveDocument.Editor
                ' When no label matches, the status is not OK, the loop is skipped and the empty
                ' transaction is simply committed.
                sres2 = ed.SelectAll(sf2)
                If sres2.Status = Bricscad.EditorInput.PromptStatus.OK Then
                    selSet2 = sres2.Value
                    ids = New ObjectIdCollection(selSet2.GetObjectIds)
                    ' Each label is decided on its own, from its own items 1 and 2 together with
                    ' oib_p, tip_objekta and the circle's list.
                    For Each id As ObjectId In ids
                        ' Labels are opened for write because both Visible and XData may be set on
                        ' them in this loop.
                        ent = acTrans2.GetObject(id, OpenMode.ForWrite)
                        i = 0
                        ' Leaving here returns Nothing and disposes the transaction without
                        ' Commit. Visibility and xdata changes already made to earlier labels in
                        ' this loop are discarded with it.
                        xVal2 = ent.GetXDataForApplication("ESS_KANAL_" & podatak22 & "_P")
                        If xVal2 Is Nothing Then
                            acTrans2.Dispose()
                            Exit Function
                        End If

                        ' j counts buffer items from the app name at 0, so j = 1 and j = 2 are the
                        ' first two values after it.
                        Dim j As Integer = 0

                        ' Item 1 of a label's xdata is compared with oib_p, and item 2 is the
                        ' label kind: KT, KN, KU, KD, LLS, DLS or TDI. Every change below requires
                        ' item 1 to equal oib_p, so labels of other items are never touched.
                        For Each tvRef2 As TypedValue In xVal2
                            ' Values are read as text with ToString. Whatever type item 1 was
                            ' stored as, it is compared with oib_p as a string.
                            If j = 1 Then podatak_jedan = tvRef2.Value.ToString()
                            If j = 2 Then podatak_dva = tvRef2.Value.ToString()

                            j = j + 1

                        Next

                        ' For a single pipe, every kind belonging to oib_p is shown and its tag
                        ' cleared. KT and KN are handled only here; the other kinds are handled in
                        ' the common checks below.
                        If tip_objekta = "RO" Then
                            ' For a single pipe the bend blocks never run. A KT label of this item
                            ' therefore ends up visible with its tag empty.
                            If podatak_jedan = oib_p And podatak_dva = "KT" Then
                                ' Setting Visible only hides or shows the label. The entity stays
                                ' in the drawing, so a later call can still select it and show it
                                ' again.
                                ent.Visible = True
                                ' The upper bound is 6, so the array holds seven values, one for
                                ' each item written below.
                                Dim vrijednosti_xdata(6) As TypedValue
                                ' Item 0 of the new buffer must be the same app name the selection
                                ' filter uses. Otherwise this label would drop out of later runs.
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                ' The layout written back is: app name, oib_p, kind, tag, then
                                ' three empty strings. The tag is empty here and FIXEDFIRST or
                                ' FIXEDLAST in the bend blocks. An empty tag removes a FIXEDFIRST
                                ' or FIXEDLAST left by an earlier run.
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                ' The kind written back is the same one that was matched, so
                                ' rewriting never turns a label into a different kind.
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KT"), 2)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                ' The buffer starts with the same app name, so assigning it
                                ' replaces this application's xdata on the entity. The label
                                ' therefore still matches the selection filter on later runs.
                                ' Items 3 to 6 are written fresh, so anything stored there before
                                ' becomes an empty string.
                                Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                ' The new buffer fully replaces the items under this app name, so
                                ' anything that followed item 6 before is gone after this call.
                                ent.XData = nova_xdata
                            End If

                            ' This is the KN counterpart of the KT block above, with the same
                            ' seven-item layout and an empty tag.
                            If podatak_jedan = oib_p And podatak_dva = "KN" Then
                                ent.Visible = True
                                Dim vrijednosti_xdata(6) As TypedValue
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KN"), 2)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                ent.XData = nova_xdata
                            End If
                        End If
                        ' These checks sit outside the RO test, so they also run for a bend. KU,
                        ' KD, LLS, DLS and TDI labels are first shown with their tag cleared, and
                        ' the position blocks further down then override that for a bend. KT and
                        ' KN labels of a bend are not touched before the position blocks.
                        If podatak_jedan = oib_p And podatak_dva = "KU" Then
                            ' For a bend, this shown state holds only until the position blocks
                            ' below set KU again. For a single pipe, it is final.
                            ent.Visible = True
                            Dim vrijednosti_xdata(6) As TypedValue
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KU"), 2)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                            ent.XData = nova_xdata
                        End If
                        If podatak_jedan = oib_p And podatak_dva = "KD" Then
                            ' KD is shown and cleared here. A bend at the first or last position
                            ' later hides it again and tags it.
                            ent.Visible = True
                            Dim vrijednosti_xdata(6) As TypedValue
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KD"), 2)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                            ent.XData = nova_xdata
                        End If
                        If podatak_jedan = oib_p And podatak_dva = "LLS" Then
                            ' LLS follows the same pattern as KD, with the position blocks below
                            ' able to override it for a bend.
                            ent.Visible = True
                            Dim vrijednosti_xdata(6) As TypedValue
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "LLS"), 2)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                            ent.XData = nova_xdata
                        End If
                        If podatak_jedan = oib_p And podatak_dva = "DLS" Then
                            ' DLS is handled exactly as LLS, with the same shown state, empty tag
                            ' and later override for a bend.
                            ent.Visible = True
                            Dim vrijednosti_xdata(6) As TypedValue
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "DLS"), 2)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                            ent.XData = nova_xdata
                        End If

                        If podatak_jedan = oib_p And podatak_dva = "TDI" Then
                            ' TDI is shown here as well. For a bend, each of the three position
                            ' cases below hides it.
                            ent.Visible = True
                            Dim vrijednosti_xdata(6) As TypedValue
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "TDI"), 2)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                            ent.XData = nova_xdata
                        End If


                        ' tip_objekta was fixed at the start from podatak30 and does not change
                        ' inside the loop, so every label of this call takes the same branch.
                        If tip_objekta = "KOLJENO" Then

                            ' With no ';' in the list, nothing below runs and the labels keep the
                            ' state set above. This includes the case where no circle was found
                            ' and ispisi_ovo is still empty.
                            If InStr(1, ispisi_ovo, ";", CompareMethod.Binary) = 0 Then

                            Else
                                ' The list is item 1 of the circle's xdata. It is known to hold a
                                ' ';', so Split yields at least two entries and index 0 and UBound
                                ' never coincide. At most one of the first and last blocks
                                ' therefore runs. A trailing ';' counts as an entry: "12;15;"
                                ' splits into three entries with UBound 2, so "15" is in the
                                ' middle, not last.
                                niz = ispisi_ovo.Split(";")  'zapisi u kanal info koji su brojevi!
                                ' The loop does not stop at the first match, so if oib_p occurs
                                ' more than once the last matching index wins. Example: "12;15;20"
                                ' with oib_p "15" gives index 1.
                                For i = 0 To UBound(niz)
                                    ' The comparison is on whole entries, including any spaces
                                    ' Split leaves in them. An entry " 15" does not match an oib_p
                                    ' of "15".
                                    If oib_p = niz(i) Then
                                        ' The split and search are repeated for every label. They
                                        ' give the same index each time, because ispisi_ovo and
                                        ' oib_p do not change inside the loop.
                                        daliimajos = i
                                    End If
                                Next
                                ' Index 0 covers oib_p being first in the list, and also oib_p not
                                ' being in the list at all when there was no earlier match. At the
                                ' first position only KU stays shown. The other kinds are hidden,
                                ' and every rewritten label is tagged FIXEDFIRST.
                                If daliimajos = 0 Then 'ako nema
                                    ' At the first position a TDI label is hidden and tagged
                                    ' FIXEDFIRST, as the other hidden kinds are.
                                    If podatak_jedan = oib_p And podatak_dva = "KT" Then

                                        ' At the first position a bend hides KT. It also writes
                                        ' FIXEDFIRST into item 3 so the label records that it was
                                        ' set by position.
                                        ent.Visible = False

                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KT"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If
                                    ' KN is hidden at the first position. This is the reverse of
                                    ' the last position, where KN is the kind that stays shown.
                                    If podatak_jedan = oib_p And podatak_dva = "KN" Then
                                        ent.Visible = False

                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KN"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If
                                    ' KU is the only kind kept visible at the first position. It
                                    ' still gets the FIXEDFIRST tag like the hidden kinds.
                                    If podatak_jedan = oib_p And podatak_dva = "KU" Then
                                        ent.Visible = True
                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KU"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If

                                    ' KD, LLS and DLS are hidden at the first position, overriding
                                    ' the shown state the common checks gave them earlier for this
                                    ' label.
                                    If podatak_jedan = oib_p And podatak_dva = "KD" Then
                                        ent.Visible = False

                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KD"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If
                                    If podatak_jedan = oib_p And podatak_dva = "LLS" Then
                                        ent.Visible = False

                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "LLS"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If

                                    If podatak_jedan = oib_p And podatak_dva = "DLS" Then
                                        ent.Visible = False

                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "DLS"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If
                                    If podatak_jedan = oib_p And podatak_dva = "TDI" Then
                                        ent.Visible = False
                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "TDI"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If


                                End If
                                ' At the last position only KN stays shown, and every rewritten
                                ' label, TDI included, is tagged FIXEDLAST. Example: "12;15;20"
                                ' with oib_p "20" gives index 2, which equals UBound.
                                If daliimajos = UBound(niz, 1) Then
                                    ' For "12;15", UBound is 1. "12" takes the first block and
                                    ' "15" takes this one, and no entry falls in the middle.
                                    If podatak_jedan = oib_p And podatak_dva = "KT" Then

                                        ' At the last position KT is hidden, as at the first, but
                                        ' tagged FIXEDLAST.
                                        ent.Visible = False

                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KT"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If
                                    ' KN is the one kind shown at the last position, mirroring KU
                                    ' at the first position.
                                    If podatak_jedan = oib_p And podatak_dva = "KN" Then
                                        ent.Visible = True

                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KN"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If
                                    ' KU is hidden at the last position even though it is the kind
                                    ' shown at the first.
                                    If podatak_jedan = oib_p And podatak_dva = "KU" Then
                                        ent.Visible = False
                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KU"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If
                                    If podatak_jedan = oib_p And podatak_dva = "KD" Then
                                        ent.Visible = False

                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KD"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If
                                    If podatak_jedan = oib_p And podatak_dva = "LLS" Then
                                        ent.Visible = False
                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "LLS"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If

                                    If podatak_jedan = oib_p And podatak_dva = "DLS" Then
                                        ent.Visible = False
                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "DLS"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If
                                    If podatak_jedan = oib_p And podatak_dva = "TDI" Then
                                        ent.Visible = False
                                        Dim vrijednosti_xdata(6) As TypedValue
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & podatak22 & "_P"), 0)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "TDI"), 2)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                        vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                        Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                        ent.XData = nova_xdata
                                    End If

                                End If
                                ' This is the middle position, neither first nor last. KN and KU
                                ' are shown and the rest are hidden. Only visibility changes here;
                                ' the xdata is not rewritten. So KT and KN keep whatever tag they
                                ' already carried, while the other kinds had their tag cleared by
                                ' the common checks above.
                                If daliimajos <> UBound(niz, 1) Then
                                    ' This check and the one above it together select the middle
                                    ' entries. For "12;15;20", only "15" with index 1 passes both.
                                    If daliimajos <> 0 Then

                                        ' In the middle, KT is hidden and KN and KU are both
                                        ' shown, so two kinds stay visible instead of one.
                                        If podatak_jedan = oib_p And podatak_dva = "KT" Then
                                            ent.Visible = False
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "KN" Then
                                            ent.Visible = True
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "KU" Then
                                            ent.Visible = True
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "KD" Then
                                            ent.Visible = False
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "LLS" Then
                                            ent.Visible = False
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "DLS" Then
                                            ent.Visible = False
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "TDI" Then
                                            ent.Visible = False
                                        End If
                                    End If
                                End If


                            End If


                        End If



                    Next

                End If
                ' All visibility and xdata changes of this label pass become permanent together at
                ' this Commit.
                acTrans2.Commit()
                ' If an exception occurs before this Commit, the label changes are discarded when
                ' the Finally block disposes the transaction.
                acTrans2.Dispose()

            Finally
                ' This disposes acTrans2 on every exit from the label pass, as the Finally block
                ' does in the circle pass.
                If acTrans2 IsNot Nothing Then
                    acTrans2.Dispose


                End If
            End Try

            'prođi što ima na brojevima!

        Else

            ' Each entry is a channel suffix. An empty entry from a doubled or trailing ';' is
            ' searched under the bare names "ESScad_KANAL" and "ESS_KANAL__P".
            niz = podatak22.Split(";")
            ' Channels are processed in list order. An early exit for one channel stops the loop,
            ' so later entries are never reached.
            For brojac = 0 To UBound(niz, 1)

                ' This is cleared for every channel. When no circle is found for this channel, the
                ' previous channel's list is not reused and the position logic is skipped.
                ispisi_ovo = ""
                ' Resetting the index per channel keeps the previous channel's position from
                ' applying when oib_p is missing from this channel's list.
                daliimajos = 0
                acDoc = Application.DocumentManager.MdiActiveDocument
                ' The document and database are looked up again for each channel, so each pair of
                ' transactions uses whatever document is active at that moment.
                db = acDoc.Database
                ' Each channel gets its own pair of transactions, committed before the next
                ' channel starts. Channels are therefore changed one after another, not as a
                ' single unit.
                acTrans = db.TransactionManager.StartTransaction()
                Try

                    ids = New ObjectIdCollection
                    tv = New TypedValue(1) {}
                    tv.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                    ' The suffix is niz(brojac). For "3;7", the second pass looks for circles
                    ' under "ESScad_KANAL7".
                    tv.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & niz(brojac)), 1)
                    sf = New SelectionFilter(tv)
                    ed = Application.DocumentManager.MdiActiveDocument.Editor
                    ' A channel with no matching circle leaves ispisi_ovo empty. Its labels are
                    ' still processed, and for a bend the position rules are skipped.
                    sres = ed.SelectAll(sf)
                    If sres.Status = Bricscad.EditorInput.PromptStatus.OK Then
                        selSet = sres.Value
                        ids = New ObjectIdCollection(selSet.GetObjectIds)
                        For Each id As ObjectId In ids
                            ' As in the single-channel branch, the circle is only read, and the
                            ' object stays valid only within acTrans.
                            ent2 = acTrans.GetObject(id, OpenMode.ForWrite)
                            i = 0
                            ' The app name is rebuilt here with the same suffix the filter used,
                            ' so it matches the xdata the circle was selected for.
                            xVal = ent2.GetXDataForApplication("ESScad_KANAL" & niz(brojac))
                            If xVal Is Nothing Then
                                ' Returning False here leaves channels already processed in this
                                ' call committed. This channel and the ones after it are not
                                ' changed.
                                acTrans.Dispose()
                                promjena_vidljivosti_kota_u_svim_uzduznima = False
                                Exit Function
                            End If

                            Dim k As Integer = 0
                            For Each tvRef As TypedValue In xVal
                                ' When several circles carry this channel's app name, the list
                                ' from the last one read is used for this channel's labels.
                                If k = 1 Then ispisi_ovo = tvRef.Value.ToString()

                                k = k + 1

                            Next
                        Next

                    End If
                    ' Committing here ends the read-only circle pass for this channel before its
                    ' labels are opened.
                    acTrans.Commit()
                    acTrans.Dispose()

                Finally
                    If acTrans IsNot Nothing Then
                        acTrans.Dispose


                    End If
                End Try

                ' ako nema nista, znaci da nije u pitanju
                ' ako ima, onda je u pitanju!

                acTrans2 = db.TransactionManager.StartTransaction()
                ' The label pass for each channel starts only after that channel's circle pass has
                ' been committed and disposed.
                Try

                    ids = New ObjectIdCollection
                    ' This filter accepts lines, block references and text, as the single-channel
                    ' filter does.
                    ' There are six slots: the two operators, three entity types and the app name.
                    tv2 = New TypedValue(5) {}
                    tv2.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
                    tv2.SetValue(New TypedValue(DxfCode.Start, "Line,"), 1)
                    tv2.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 2)
                    tv2.SetValue(New TypedValue(DxfCode.Start, "Text,"), 3)

                    tv2.SetValue(New TypedValue(DxfCode.Operator, "or>"), 4)
                    ' The suffix follows the same pattern as the single-channel case, so "7"
                    ' selects labels registered under "ESS_KANAL_7_P".
                    tv2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 5)
                    sf2 = New SelectionFilter(tv2)
                    ed = Application.DocumentManager.MdiActiveDocument.Editor
                    ' If no label matches for this channel, the loop body is skipped and the loop
                    ' moves on to the next channel.
                    sres2 = ed.SelectAll(sf2)
                    If sres2.Status = Bricscad.EditorInput.PromptStatus.OK Then
                        selSet2 = sres2.Value
                        ids = New ObjectIdCollection(selSet2.GetObjectIds)
                        For Each id As ObjectId In ids
                            ' Labels are opened for write in the channel's own transaction, so the
                            ' changes become permanent only when that transaction commits.
                            ent = acTrans2.GetObject(id, OpenMode.ForWrite)
                            i = 0
                            ' This name must be identical to the one in the filter, or a selected
                            ' label would return no xdata and end the function.
                            xVal2 = ent.GetXDataForApplication("ESS_KANAL_" & niz(brojac) & "_P")
                            ' Leaving here ends the whole function. Channels earlier in the list
                            ' were committed in their own transactions and stay changed. This
                            ' channel's changes are discarded with the uncommitted transaction,
                            ' and later channels are not processed.
                            If xVal2 Is Nothing Then
                                acTrans2.Dispose()
                                Exit Function
                            End If

                            Dim j As Integer = 0

                            For Each tvRef2 As TypedValue In xVal2
                                ' As in the single-channel branch, these two values are not
                                ' cleared between labels and are read only when their positions
                                ' exist.
                                If j = 1 Then podatak_jedan = tvRef2.Value.ToString()
                                If j = 2 Then podatak_dva = tvRef2.Value.ToString()

                                j = j + 1

                            Next

                            ' This is the same rule as in the single-channel branch: KT and KN are
                            ' shown and untagged only for a single pipe.
                            If tip_objekta = "RO" Then
                                ' Only oib_p links a label to the item. The same oib_p can
                                ' therefore match labels in several channels of the list, and each
                                ' channel's labels are handled.
                                If podatak_jedan = oib_p And podatak_dva = "KT" Then
                                    ent.Visible = True
                                    Dim vrijednosti_xdata(6) As TypedValue
                                    ' The app name written back is built from niz(brojac), the
                                    ' current channel, so each label keeps the registration it was
                                    ' selected by.
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KT"), 2)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                    Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                    ent.XData = nova_xdata
                                End If

                                If podatak_jedan = oib_p And podatak_dva = "KN" Then
                                    ent.Visible = True
                                    Dim vrijednosti_xdata(6) As TypedValue
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KN"), 2)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                    vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                    Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                    ent.XData = nova_xdata
                                End If

                            End If

                            ' These common checks run for both a single pipe and a bend, TDI
                            ' included, as in the single-channel branch.
                            If podatak_jedan = oib_p And podatak_dva = "KU" Then
                                ' As in the single-channel branch, KU is first shown with its tag
                                ' cleared, and a bend may override that in the position blocks
                                ' that follow.
                                ent.Visible = True
                                Dim vrijednosti_xdata(6) As TypedValue
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KU"), 2)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                ent.XData = nova_xdata
                            End If

                            If podatak_jedan = oib_p And podatak_dva = "KD" Then
                                ' KD is shown and untagged here. For a bend, the position checks
                                ' below can hide it again.
                                ent.Visible = True
                                Dim vrijednosti_xdata(6) As TypedValue
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KD"), 2)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                ent.XData = nova_xdata
                            End If

                            If podatak_jedan = oib_p And podatak_dva = "LLS" Then
                                ' LLS is shown here and can be hidden again by the bend position
                                ' checks below.
                                ent.Visible = True
                                Dim vrijednosti_xdata(6) As TypedValue
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "LLS"), 2)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                ent.XData = nova_xdata
                            End If

                            If podatak_jedan = oib_p And podatak_dva = "DLS" Then
                                ' DLS follows the same rule as LLS.
                                ent.Visible = True
                                Dim vrijednosti_xdata(6) As TypedValue
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "DLS"), 2)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                ent.XData = nova_xdata
                            End If
                            If podatak_jedan = oib_p And podatak_dva = "TDI" Then
                                ' TDI is shown here. At every bend position it is hidden again
                                ' further down.
                                ent.Visible = True
                                Dim vrijednosti_xdata(6) As TypedValue
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "TDI"), 2)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 3)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                ent.XData = nova_xdata
                            End If


                            ' tip_objekta applies to every channel in the list, because podatak30
                            ' is checked once before the loop.
                            If tip_objekta = "KOLJENO" Then

                                ' This test uses the current channel's list, which was reset to
                                ' empty at the start of the channel, so no earlier channel's list
                                ' can trigger it.
                                If InStr(1, ispisi_ovo, ";", CompareMethod.Binary) = 0 Then

                                Else
                                    ' niz2 is used so that the channel list in niz stays intact
                                    ' for the brojac loop.
                                    niz2 = ispisi_ovo.Split(";")  'zapisi u kanal info koji su brojevi!
                                    ' daliimajos is reset for each channel, so if oib_p is not in
                                    ' this channel's list, the first-position rule runs below.
                                    For i = 0 To UBound(niz2)
                                        ' As in the single-channel branch, the comparison is an
                                        ' exact string match on each entry, and the last matching
                                        ' index is kept.
                                        If oib_p = niz2(i) Then

                                            daliimajos = i
                                        End If
                                    Next
                                    ' This is the same first-position rule as in the
                                    ' single-channel branch.
                                    If daliimajos = 0 Then 'ako nema
                                        ' For a channel whose list does not contain oib_p, this
                                        ' first-position block still runs, because the index
                                        ' remains 0.
                                        If podatak_jedan = oib_p And podatak_dva = "KT" Then

                                            ent.Visible = False

                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KT"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "KN" Then
                                            ent.Visible = False

                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KN"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "KU" Then
                                            ' KU stays visible at the first position in each
                                            ' channel, as in the single-channel branch.
                                            ent.Visible = True
                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KU"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If

                                        If podatak_jedan = oib_p And podatak_dva = "KD" Then
                                            ent.Visible = False

                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KD"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "LLS" Then
                                            ent.Visible = False

                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "LLS"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If

                                        If podatak_jedan = oib_p And podatak_dva = "DLS" Then
                                            ent.Visible = False

                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "DLS"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "TDI" Then
                                            ent.Visible = False

                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "TDI"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDFIRST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                    End If

                                    ' This is the same last-position rule as in the single-channel
                                    ' branch.
                                    If daliimajos = UBound(niz2, 1) Then
                                        ' A two-entry list has no middle, so its two entries map
                                        ' to the first and last blocks only.
                                        If podatak_jedan = oib_p And podatak_dva = "KT" Then

                                            ent.Visible = False

                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KT"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "KN" Then
                                            ' KN stays visible at the last position, as in the
                                            ' single-channel branch.
                                            ent.Visible = True

                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KN"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "KU" Then
                                            ent.Visible = False
                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KU"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "KD" Then
                                            ent.Visible = False

                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KD"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "LLS" Then
                                            ent.Visible = False
                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "LLS"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If

                                        If podatak_jedan = oib_p And podatak_dva = "DLS" Then
                                            ent.Visible = False
                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "DLS"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If
                                        If podatak_jedan = oib_p And podatak_dva = "TDI" Then
                                            ent.Visible = False
                                            Dim vrijednosti_xdata(6) As TypedValue
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & niz(brojac) & "_P"), 0)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_p), 1)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "TDI"), 2)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "FIXEDLAST"), 3)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4) ' broj crteza = 4
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                                            vrijednosti_xdata.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)
                                            Dim nova_xdata As New ResultBuffer(vrijednosti_xdata)
                                            ent.XData = nova_xdata
                                        End If


                                    End If
                                    ' At the middle position only visibility changes here: there
                                    ' is no xdata rewrite.
                                    If daliimajos <> UBound(niz2, 1) Then
                                        ' For "12;15;20" with oib_p "15", the index is 1, so only
                                        ' this middle block changes the labels after the common
                                        ' checks.
                                        If daliimajos <> 0 Then

                                            ' As in the single-channel middle case, only Visible
                                            ' changes here, so the tags already stored on the
                                            ' labels are left as they are.
                                            If podatak_jedan = oib_p And podatak_dva = "KT" Then
                                                ent.Visible = False
                                            End If
                                            If podatak_jedan = oib_p And podatak_dva = "KN" Then
                                                ent.Visible = True
                                            End If
                                            If podatak_jedan = oib_p And podatak_dva = "KU" Then
                                                ent.Visible = True
                                            End If
                                            If podatak_jedan = oib_p And podatak_dva = "KD" Then
                                                ent.Visible = False
                                            End If
                                            If podatak_jedan = oib_p And podatak_dva = "LLS" Then
                                                ent.Visible = False
                                            End If
                                            If podatak_jedan = oib_p And podatak_dva = "DLS" Then
                                                ent.Visible = False
                                            End If
                                            If podatak_jedan = oib_p And podatak_dva = "TDI" Then
                                                ent.Visible = False
                                            End If
                                        End If
                                    End If


                                End If


                            End If



                        Next

                    End If
                    ' This channel's label changes become permanent here, before the next
                    ' channel's first pass starts.
                    acTrans2.Commit()
                    ' After this Commit, a later failure for another channel cannot undo this
                    ' channel's label changes.
                    acTrans2.Dispose()

                Finally
                    If acTrans2 IsNot Nothing Then
                        ' Disposal here runs for each channel on every way out of its label pass,
                        ' so no transaction is carried into the next iteration.
                        acTrans2.Dispose


                    End If
                End Try

                'prođi što ima na brojevima!
            Next


        End If

    End Function

End Module
