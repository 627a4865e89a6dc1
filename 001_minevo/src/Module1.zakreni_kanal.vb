' Lets the user pick a sewer pipe or inspection shaft and opens the channel-rotation dialog, set
' up according to whether the pick belongs to the main channel or a side channel. The picked
' entity's "ESScad" XData is read into positional string fields. The channel number comes from its
' layer name. That number finds marker circles whose XData gives the main-channel layer and the
' channel's rotated flag. A scan of shaft blocks decides whether the pick sits on the main
' channel. The layer name and channel number are left in module-level variables, and the form's
' label and radio buttons are set from these results.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports ESSCAD.OVJ_GL_EL_PROJ
Imports Teigha.Geometry
Imports Bricscad.Internal
Partial Module Module1

#Region "ZAKREN KANALE"

    ''' <summary>
    ''' Runs four transactions one after another, each opened, read and committed before the next
    ''' starts. Each later step depends on values the earlier ones left in local variables: the
    ''' type, the main-channel layer, the main-channel flag and the rotated flag. The sub returns
    ''' early, with no dialog, when a needed piece of XData or a separator is missing.
    ''' </summary>
    Sub zakreni_kanal()
        ' With this in effect, a runtime error does not abort the command. Execution moves on to
        ' the next statement, so a failed call leaves the affected variable at its previous value,
        ' usually the "0" default.
        On Error Resume Next

        ' Each RB* field receives one positional value from the "ESScad" XData. The "0" default
        ' survives when the buffer is shorter than that position.
        Dim RBkanal As String = "0"
        Dim RBtip As String = "0"
        Dim RBnaz As String = "0"
        Dim RBops As String = "0"
        Dim RBnav As String = "0"
        Dim RBizv As String = "0"
        Dim RBsid As String = "0"
        Dim RBdub As String = "0"
        Dim RBstat As String = "0"
        Dim RBbrej As String = "0"

        ' Four groups of x, y, z and the related povod value, at XData positions 11–26.
        Dim RBx As String = "0"
        Dim RBy As String = "0"
        Dim RBz As String = "0"
        Dim RBpovod As String = "0"

        Dim RBx2 As String = "0"
        Dim RBy2 As String = "0"
        Dim RBz2 As String = "0"
        Dim RBpovod2 As String = "0"

        Dim RBx3 As String = "0"
        Dim RBy3 As String = "0"
        Dim RBz3 As String = "0"
        Dim RBpovod3 As String = "0"

        Dim RBx4 As String = "0"
        Dim RBy4 As String = "0"
        Dim RBz4 As String = "0"
        Dim RBpovod4 As String = "0"


        ' XData positions 27 and 28.
        Dim RBlen As String = "0"
        Dim RBnap As String = "0"


        ' Positions 29 and 30 of the same XData buffer. They are read and separator-normalised
        ' here but not used later in this sub.
        Dim hendl_bloka_za_zakrenuti_kanal As String = "0"
        Dim fi_rotacije As String = "0"



        ' Set to True only by the third transaction, when a matching shaft block on the picked
        ' object's layer is found. It selects the main-channel branch of the dialog setup.
        Dim aktivni_kanal As Boolean = False

        ' Position counter for the XData loop. Index 0 is the application-name entry, which no
        ' field takes.
        Dim rbbrojac As Integer = 0

        ' Everything below works on the drawing that is active when the command starts.
        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ent As PromptEntityOptions
        Dim entres As Object
        ' Only block references and lines can be picked. The reject message is shown for any other
        ' entity type.
        ent = New PromptEntityOptions(vbLf & "Oznacite revizijsko okno ili cijev:")

        Dim ed As Editor = doc.Editor

        ' Passing True to AddAllowedClass also accepts classes derived from BlockReference and
        ' Line.
        ent.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        ent.AddAllowedClass(GetType(BlockReference), True)
        ent.AddAllowedClass(GetType(Line), True)


        ' entres is declared As Object, so status and objectid below are resolved late-bound at
        ' run time.
        entres = ed.GetEntity(ent)


        ' Only OK goes on to do work. Cancel and Error exit explicitly, and any other status falls
        ' through to the end of the sub.
        Select Case entres.status
            Case PromptStatus.OK

                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    ' GetObject on the ObjectId runs inside the transaction just started, so the
                    ' entity belongs to it.
                    Dim entity As Entity = DirectCast(entres.objectid.getobject(OpenMode.ForWrite), Entity)
                    ' The layer is stored in a module-level variable. It later supplies the
                    ' channel number and is compared against shaft block layers.
                    LEJER_GL_OBJEKTA_zakreni_kan = entity.Layer
                    ' ako je OK onda nastavi do kraja (funkcija)
                    If TypeOf entity Is BlockReference Or TypeOf entity Is Line Then
                        ' Registers the "ESScad" application name if it is missing. If the sub
                        ' then exits because the entity has no XData, the transaction is disposed
                        ' without Commit, so that new registration is discarded.
                        Dim acReg As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                        If Not acReg.Has("ESScad") Then
                            acReg.UpgradeOpen()
                            Dim acRegAppTblRec As New RegAppTableRecord()
                            acRegAppTblRec.Name = "ESScad"
                            acReg.Add(acRegAppTblRec)
                            tr.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                        End If

                        ' With no "ESScad" XData there is nothing to identify the object, so the
                        ' command ends quietly with no message.
                        Dim rb As ResultBuffer = entity.GetXDataForApplication("ESScad")
                        If rb Is Nothing Then
                            acReg.Dispose()
                            tr.Dispose()
                            Exit Sub
                        End If


                        Dim tv As TypedValue
                        ' Values are taken purely by position, not by DXF group code. The layout
                        ' must be: app name, channel, type, name, then the remaining fields in the
                        ' order below. A shorter buffer leaves the trailing fields at "0".
                        For Each tv In rb
                            If rbbrojac = 1 Then RBkanal = tv.Value.ToString()
                            If rbbrojac = 2 Then RBtip = tv.Value.ToString()
                            If rbbrojac = 3 Then RBnaz = tv.Value.ToString()
                            If rbbrojac = 4 Then RBops = tv.Value.ToString()
                            If rbbrojac = 5 Then RBnav = tv.Value.ToString()
                            If rbbrojac = 6 Then RBizv = tv.Value.ToString()
                            If rbbrojac = 7 Then RBsid = tv.Value.ToString()
                            If rbbrojac = 8 Then RBdub = tv.Value.ToString()
                            If rbbrojac = 9 Then RBstat = tv.Value.ToString()
                            If rbbrojac = 10 Then RBbrej = tv.Value.ToString()

                            If rbbrojac = 11 Then RBx = tv.Value.ToString()
                            If rbbrojac = 12 Then RBy = tv.Value.ToString()
                            If rbbrojac = 13 Then RBz = tv.Value.ToString()
                            If rbbrojac = 14 Then RBpovod = tv.Value.ToString()

                            If rbbrojac = 15 Then RBx2 = tv.Value.ToString()
                            If rbbrojac = 16 Then RBy2 = tv.Value.ToString()
                            If rbbrojac = 17 Then RBz2 = tv.Value.ToString()
                            If rbbrojac = 18 Then RBpovod2 = tv.Value.ToString()

                            If rbbrojac = 19 Then RBx3 = tv.Value.ToString()
                            If rbbrojac = 20 Then RBy3 = tv.Value.ToString()
                            If rbbrojac = 21 Then RBz3 = tv.Value.ToString()
                            If rbbrojac = 22 Then RBpovod3 = tv.Value.ToString()

                            If rbbrojac = 23 Then RBx4 = tv.Value.ToString()
                            If rbbrojac = 24 Then RBy4 = tv.Value.ToString()
                            If rbbrojac = 25 Then RBz4 = tv.Value.ToString()
                            If rbbrojac = 26 Then RBpovod4 = tv.Value.ToString()

                            If rbbrojac = 27 Then RBlen = tv.Value.ToString()


                            If rbbrojac = 28 Then RBnap = tv.Value.ToString()

                            ' Position 29 holds a handle string. Position 30 holds the rotation
                            ' value.
                            If rbbrojac = 29 Then hendl_bloka_za_zakrenuti_kanal = tv.Value.ToString()

                            If rbbrojac = 30 Then fi_rotacije = tv.Value.ToString()

                            ' Increments on every entry, including index 0, so position n
                            ' corresponds to the (n+1)-th TypedValue in the buffer.
                            rbbrojac = rbbrojac + 1
                        Next

                        ' Formatting 0.6 with the current culture gives "0.6" or "0,6". Mid(…, 2,
                        ' 1) then takes the second character, which is the culture's decimal
                        ' separator.
                        Dim pomocna_sa As Double = 0.6
                        ' When the culture uses ".", every comma in the stored values becomes a
                        ' dot. For example, "12,5" becomes "12.5". RBkanal is not in this list, so
                        ' its text stays exactly as stored.
                        If Mid(pomocna_sa.ToString, 2, 1) = "." Then
                            RBtip = RBtip.Replace(",", ".")
                            RBnaz = RBnaz.Replace(",", ".")
                            RBops = RBops.Replace(",", ".")
                            RBnav = RBnav.Replace(",", ".")
                            RBizv = RBizv.Replace(",", ".")
                            RBsid = RBsid.Replace(",", ".")
                            RBdub = RBdub.Replace(",", ".")
                            RBstat = RBstat.Replace(",", ".")
                            RBbrej = RBbrej.Replace(",", ".")
                            RBx = RBx.Replace(",", ".")
                            RBy = RBy.Replace(",", ".")
                            RBz = RBz.Replace(",", ".")
                            RBpovod = RBpovod.Replace(",", ".")
                            RBx2 = RBx2.Replace(",", ".")
                            RBy2 = RBy2.Replace(",", ".")
                            RBz2 = RBz2.Replace(",", ".")
                            RBpovod2 = RBpovod2.Replace(",", ".")

                            RBx3 = RBx3.Replace(",", ".")
                            RBy3 = RBy3.Replace(",", ".")
                            RBz3 = RBz3.Replace(",", ".")
                            RBpovod3 = RBpovod3.Replace(",", ".")

                            RBx4 = RBx4.Replace(",", ".")
                            RBy4 = RBy4.Replace(",", ".")
                            RBz4 = RBz4.Replace(",", ".")
                            RBpovod4 = RBpovod4.Replace(",", ".")

                            RBlen = RBlen.Replace(",", ".")
                            RBnap = RBnap.Replace(",", ".")
                            hendl_bloka_za_zakrenuti_kanal = hendl_bloka_za_zakrenuti_kanal.Replace(",", ".")

                            fi_rotacije = fi_rotacije.Replace(",", ".")

                        End If

                        ' The opposite case for cultures using ",": "12.5" becomes "12,5". Only
                        ' one of the two blocks can run, because the second character is one or
                        ' the other.
                        If Mid(pomocna_sa.ToString, 2, 1) = "," Then
                            RBtip = RBtip.Replace(".", ",")
                            RBnaz = RBnaz.Replace(".", ",")
                            RBops = RBops.Replace(".", ",")
                            RBnav = RBnav.Replace(".", ",")
                            RBizv = RBizv.Replace(".", ",")
                            RBsid = RBsid.Replace(".", ",")
                            RBdub = RBdub.Replace(".", ",")
                            RBstat = RBstat.Replace(".", ",")
                            RBbrej = RBbrej.Replace(".", ",")
                            RBx = RBx.Replace(".", ",")
                            RBy = RBy.Replace(".", ",")
                            RBz = RBz.Replace(".", ",")
                            RBpovod = RBpovod.Replace(".", ",")
                            RBx2 = RBx2.Replace(".", ",")
                            RBy2 = RBy2.Replace(".", ",")
                            RBz2 = RBz2.Replace(".", ",")
                            RBpovod2 = RBpovod2.Replace(".", ",")
                            RBx3 = RBx3.Replace(".", ",")
                            RBy3 = RBy3.Replace(".", ",")
                            RBz3 = RBz3.Replace(".", ",")
                            RBpovod3 = RBpovod3.Replace(".", ",")
                            RBx4 = RBx4.Replace(".", ",")
                            RBy4 = RBy4.Replace(".", ",")
                            RBz4 = RBz4.Replace(".", ",")
                            RBpovod4 = RBpovod4.Replace(".", ",")


                            RBlen = RBlen.Replace(".", ",")
                            RBnap = RBnap.Replace(".", ",")
                            hendl_bloka_za_zakrenuti_kanal = hendl_bloka_za_zakrenuti_kanal.Replace(".", ",")
                            fi_rotacije = fi_rotacije.Replace(".", ",")


                        End If

                        ' Commits the transaction, which keeps the "ESScad" registration if it was
                        ' just added. The entity itself was opened for write but no changes are
                        ' made to it.
                        acReg.Dispose()
                        tr.Commit()
                        tr.Dispose()

                    End If

                End Using


                ' Only pipes and inspection shafts continue. Any other type stored at position 2
                ' ends the command with no dialog.
                If RBtip = "CIJEV" Or RBtip = "REVIZIJSKO OKNO" Then

                    'pronadi broj kanala!
                    If LEJER_GL_OBJEKTA_zakreni_kan.Length <= 10 Then Exit Sub
                    ' The channel number is everything after the first 10 characters of the layer
                    ' name. For a 13-character layer, Right(layer, 3) returns its last three
                    ' characters. The check above stops the sub when the layer has no characters
                    ' beyond those ten.
                    broj_k_zakreni_kanal_public = Right(LEJER_GL_OBJEKTA_zakreni_kan, LEJER_GL_OBJEKTA_zakreni_kan.Length - 10)


                    ' Stays "0" if no marker circle is found. In that case the third transaction's
                    ' XData filter uses "0" as the application name.
                    Dim Lejer_kanala_za_ispis As String = "0"

                    Using tr As Transaction = db.TransactionManager.StartTransaction()

                        'nadi prvo broj okna prema ESScad_KANAL1
                        Dim acObjIdColl As New ObjectIdCollection()

                        ' Create the TypedValue array, then the filter
                        Dim acTypValAr(1) As TypedValue

                        ' Selects circles carrying XData registered as "ESScad_KANAL" plus the
                        ' channel number. These act as per-channel marker objects.
                        acTypValAr.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                        acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & broj_k_zakreni_kanal_public), 1)

                        Dim acSelFtr As New SelectionFilter(acTypValAr)

                        Dim acEd As Editor = Bricscad.ApplicationServices. _
                                            Application.DocumentManager.MdiActiveDocument.Editor
                        ' SelectAll searches the whole drawing with the filter, without user
                        ' interaction.
                        Dim acSSPrompt As PromptSelectionResult = acEd.SelectAll(acSelFtr)

                        ' Only if the request was correct and a set of objects was selected …
                        If acSSPrompt.Status = PromptStatus.OK Then
                            Dim acSSet As SelectionSet = acSSPrompt.Value
                            acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds())

                            Dim acObjId As Object
                            ' If several marker circles match, each one overwrites
                            ' Lejer_kanala_za_ispis, so the last one in the selection set wins.
                            For Each acObjId In acObjIdColl
                                Dim acObj As Entity = DirectCast(tr.GetObject(DirectCast(acObjId, ObjectId), OpenMode.ForRead), Entity)

                                Dim brojac As Integer = 0
                                ' The filter already guarantees this XData exists, but a Nothing
                                ' result still ends the sub.
                                Dim acrb As ResultBuffer = acObj.GetXDataForApplication("ESScad_KANAL" & broj_k_zakreni_kanal_public)
                                If acrb Is Nothing Then

                                    tr.Dispose()
                                    Exit Sub
                                End If
                                Dim Objekat_za_ispis As String = ""
                                Dim acTv As TypedValue
                                For Each acTv In acrb
                                    ' Only the first value after the application name is used. It
                                    ' is a ";"-separated string.
                                    If brojac = 1 Then Objekat_za_ispis = acTv.Value.ToString()
                                    brojac = brojac + 1
                                Next

                                ' A value without ";" ends the command before any dialog is shown.
                                If InStr(1, Objekat_za_ispis, ";") = 0 Then Exit Sub
                                ' The first field of the split string is the layer of the main
                                ' channel, which is compared with block XData in the next
                                ' transaction.
                                Dim k_o_bloka() As String = Objekat_za_ispis.Split(";")
                                'lejer kanala gdje se nalazi blok

                                Lejer_kanala_za_ispis = k_o_bloka(0)

                            Next
                        End If

                        ' sacuvati promjenu pomocu tr.Commit();
                        tr.Commit()
                        tr.Dispose()

                    End Using

                    ' Decides whether the picked object lies on the main channel. It looks for
                    ' blocks that carry both "ESScad" XData and XData registered under the
                    ' main-channel layer name, with lines and text excluded.
                    Using tr As Transaction = db.TransactionManager.StartTransaction()
                        'provjeri da li je oznaceni objekat u glavnom kanalu
                        Dim acObjIdColl As New ObjectIdCollection()

                        ' Eight filter entries. The two <not … not> pairs exclude Line and Text
                        ' entities. The two application-name entries must both match, because
                        ' filter conditions with no operator are combined as AND.
                        Dim acTypValAr(7) As TypedValue
                        acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
                        acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "<not"), 1)
                        acTypValAr.SetValue(New TypedValue(DxfCode.Start, "Line,"), 2)
                        acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "not>"), 3)
                        acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "<not"), 4)
                        acTypValAr.SetValue(New TypedValue(DxfCode.Start, "Text,"), 5)
                        acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "not>"), 6)
                        ' Uses the layer name found above as an XData application name. Only
                        ' entities tagged with that name pass.
                        acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, Lejer_kanala_za_ispis), 7)

                        Dim acSelFtr As New SelectionFilter(acTypValAr)
                        Dim acEd As Editor = Bricscad.ApplicationServices. _
                                            Application.DocumentManager.MdiActiveDocument.Editor
                        Dim acSSPrompt As PromptSelectionResult = acEd.SelectAll(acSelFtr)

                        If acSSPrompt.Status = PromptStatus.OK Then
                            Dim acSSet As SelectionSet = acSSPrompt.Value
                            acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds())

                            Dim acObjId As Object
                            For Each acObjId In acObjIdColl
                                ' Opened for write, but the loop below only reads XData and the
                                ' layer.
                                Dim acObj As Entity = DirectCast(tr.GetObject(DirectCast(acObjId, ObjectId), OpenMode.ForWrite), Entity)
                                ' Non-block entities that pass the filter, such as circles, are
                                ' skipped.
                                If TypeOf acObj Is BlockReference Then
                                    Dim brojac As Integer = 0
                                    Dim acrb As ResultBuffer = acObj.GetXDataForApplication("ESScad")
                                    If acrb Is Nothing Then
                                        tr.Dispose()
                                        Exit Sub
                                    End If

                                    Dim acTv As TypedValue
                                    ' Same positional layout as the first read. Note that this
                                    ' overwrites the RB* fields of the picked object, so after the
                                    ' loop they hold the last block's values.
                                    For Each acTv In acrb
                                        If brojac = 1 Then RBkanal = acTv.Value.ToString()
                                        If brojac = 2 Then RBtip = acTv.Value.ToString()
                                        If brojac = 3 Then RBnaz = acTv.Value.ToString()
                                        If brojac = 4 Then RBops = acTv.Value.ToString()
                                        If brojac = 5 Then RBnav = acTv.Value.ToString()
                                        If brojac = 6 Then RBizv = acTv.Value.ToString()
                                        If brojac = 7 Then RBsid = acTv.Value.ToString()
                                        If brojac = 8 Then RBdub = acTv.Value.ToString()
                                        If brojac = 9 Then RBstat = acTv.Value.ToString()
                                        If brojac = 10 Then RBbrej = acTv.Value.ToString()

                                        If brojac = 11 Then RBx = acTv.Value.ToString()
                                        If brojac = 12 Then RBy = acTv.Value.ToString()
                                        If brojac = 13 Then RBz = acTv.Value.ToString()
                                        If brojac = 14 Then RBpovod = acTv.Value.ToString()

                                        If brojac = 15 Then RBx2 = acTv.Value.ToString()
                                        If brojac = 16 Then RBy2 = acTv.Value.ToString()
                                        If brojac = 17 Then RBz2 = acTv.Value.ToString()
                                        If brojac = 18 Then RBpovod2 = acTv.Value.ToString()

                                        If brojac = 19 Then RBx3 = acTv.Value.ToString()
                                        If brojac = 20 Then RBy3 = acTv.Value.ToString()
                                        If brojac = 21 Then RBz3 = acTv.Value.ToString()
                                        If brojac = 22 Then RBpovod3 = acTv.Value.ToString()

                                        If brojac = 23 Then RBx4 = acTv.Value.ToString()
                                        If brojac = 24 Then RBy4 = acTv.Value.ToString()
                                        If brojac = 25 Then RBz4 = acTv.Value.ToString()
                                        If brojac = 26 Then RBpovod4 = acTv.Value.ToString()

                                        If brojac = 27 Then RBlen = acTv.Value.ToString()
                                        If brojac = 28 Then RBnap = acTv.Value.ToString()
                                        If brojac = 29 Then hendl_bloka_za_zakrenuti_kanal = acTv.Value.ToString()
                                        If brojac = 30 Then fi_rotacije = acTv.Value.ToString()

                                        brojac = brojac + 1
                                    Next

                                    ' Same culture-based separator normalisation as before, so the
                                    ' compared strings are in the same form. RBkanal is again left
                                    ' untouched.
                                    Dim pomocna_sa As Double = 0.6
                                    If Mid(pomocna_sa.ToString, 2, 1) = "." Then
                                        RBtip = RBtip.Replace(",", ".")
                                        RBnaz = RBnaz.Replace(",", ".")
                                        RBops = RBops.Replace(",", ".")
                                        RBnav = RBnav.Replace(",", ".")
                                        RBizv = RBizv.Replace(",", ".")
                                        RBsid = RBsid.Replace(",", ".")
                                        RBdub = RBdub.Replace(",", ".")
                                        RBstat = RBstat.Replace(",", ".")
                                        RBbrej = RBbrej.Replace(",", ".")
                                        RBx = RBx.Replace(",", ".")
                                        RBy = RBy.Replace(",", ".")
                                        RBz = RBz.Replace(",", ".")
                                        RBpovod = RBpovod.Replace(",", ".")
                                        RBx2 = RBx2.Replace(",", ".")
                                        RBy2 = RBy2.Replace(",", ".")
                                        RBz2 = RBz2.Replace(",", ".")
                                        RBpovod2 = RBpovod2.Replace(",", ".")
                                        RBx3 = RBx3.Replace(",", ".")
                                        RBy3 = RBy3.Replace(",", ".")
                                        RBz3 = RBz3.Replace(",", ".")
                                        RBpovod3 = RBpovod3.Replace(",", ".")
                                        RBx4 = RBx4.Replace(",", ".")
                                        RBy4 = RBy4.Replace(",", ".")
                                        RBz4 = RBz4.Replace(",", ".")
                                        RBpovod4 = RBpovod4.Replace(",", ".")
                                        RBlen = RBlen.Replace(",", ".")
                                        RBnap = RBnap.Replace(",", ".")
                                        hendl_bloka_za_zakrenuti_kanal = hendl_bloka_za_zakrenuti_kanal.Replace(",", ".")
                                        fi_rotacije = fi_rotacije.Replace(",", ".")
                                    End If

                                    If Mid(pomocna_sa.ToString, 2, 1) = "," Then
                                        RBtip = RBtip.Replace(".", ",")
                                        RBnaz = RBnaz.Replace(".", ",")
                                        RBops = RBops.Replace(".", ",")
                                        RBnav = RBnav.Replace(".", ",")
                                        RBizv = RBizv.Replace(".", ",")
                                        RBsid = RBsid.Replace(".", ",")
                                        RBdub = RBdub.Replace(".", ",")
                                        RBstat = RBstat.Replace(".", ",")
                                        RBbrej = RBbrej.Replace(".", ",")
                                        RBx = RBx.Replace(".", ",")
                                        RBy = RBy.Replace(".", ",")
                                        RBz = RBz.Replace(".", ",")
                                        RBpovod = RBpovod.Replace(".", ",")
                                        RBx2 = RBx2.Replace(".", ",")
                                        RBy2 = RBy2.Replace(".", ",")
                                        RBz2 = RBz2.Replace(".", ",")
                                        RBpovod2 = RBpovod2.Replace(".", ",")
                                        RBx3 = RBx3.Replace(".", ",")
                                        RBy3 = RBy3.Replace(".", ",")
                                        RBz3 = RBz3.Replace(".", ",")
                                        RBpovod3 = RBpovod3.Replace(".", ",")
                                        RBx4 = RBx4.Replace(".", ",")
                                        RBy4 = RBy4.Replace(".", ",")
                                        RBz4 = RBz4.Replace(".", ",")
                                        RBpovod4 = RBpovod4.Replace(".", ",")
                                        RBlen = RBlen.Replace(".", ",")
                                        RBnap = RBnap.Replace(".", ",")
                                        hendl_bloka_za_zakrenuti_kanal = hendl_bloka_za_zakrenuti_kanal.Replace(".", ",")
                                        fi_rotacije = fi_rotacije.Replace(".", ",")
                                    End If

                                    ' A block counts only if it is a shaft whose stored channel
                                    ' equals the main-channel layer name. For example, a shaft
                                    ' whose position-1 value equals that layer name qualifies.
                                    If RBtip = "REVIZIJSKO OKNO" And Lejer_kanala_za_ispis = RBkanal Then
                                        ' The final condition ties the result to the picked
                                        ' object. The matching shaft must sit on the same layer as
                                        ' the pick, so picking any object of the main channel sets
                                        ' the flag.
                                        If acObj.Layer = LEJER_GL_OBJEKTA_zakreni_kan Then
                                            aktivni_kanal = True
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        tr.Commit()
                        tr.Dispose()
                    End Using

                    ' Defaults used when no settings circle exists for this channel: "Kanal_" plus
                    ' the number, "Mjesoviti", and "0" for not rotated.
                    Dim pozicionirati_kanal As String = "Kanal_" & broj_k_zakreni_kanal_public
                    Dim tip_ka As String = "Mjesoviti"
                    ' Only kanal_zakrenut affects what follows. The value "1" marks the channel as
                    ' already rotated.
                    Dim kanal_zakrenut As String = "0" 'ako je kanal zakrenut onda su oznake ispod..

                    Using tr As Transaction = db.TransactionManager.StartTransaction()
                        Dim acObjIdColl As New ObjectIdCollection()

                        Dim acTypValAr(1) As TypedValue
                        acTypValAr.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                        ' Selects the channel-settings circle, whose XData application name is
                        ' "ESScad_KANAL_POSTAVKE_" plus the channel number.
                        acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & broj_k_zakreni_kanal_public), 1)

                        Dim acSelFtr As New SelectionFilter(acTypValAr)
                        Dim acEd As Editor = Bricscad.ApplicationServices. _
                                            Application.DocumentManager.MdiActiveDocument.Editor
                        Dim acSSPrompt As PromptSelectionResult = acEd.SelectAll(acSelFtr)

                        If acSSPrompt.Status = PromptStatus.OK Then
                            Dim acSSet As SelectionSet = acSSPrompt.Value
                            acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds())

                            Dim acObjId As Object
                            For Each acObjId In acObjIdColl
                                Dim acObj As Entity = DirectCast(tr.GetObject(DirectCast(acObjId, ObjectId), OpenMode.ForWrite), Entity)
                                Dim brojac As Integer = 0
                                'dohvati postavke kanala i uzmi XData
                                Dim acrb As ResultBuffer = acObj.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & broj_k_zakreni_kanal_public)
                                If acrb Is Nothing Then
                                    tr.Dispose()
                                    Exit Sub
                                End If
                                Dim acTv As TypedValue
                                ' Positions 1 to 3 of the settings XData give the position text,
                                ' the channel type and the rotated flag. The last matching circle
                                ' wins.
                                For Each acTv In acrb
                                    If brojac = 1 Then pozicionirati_kanal = acTv.Value.ToString()
                                    If brojac = 2 Then tip_ka = acTv.Value.ToString()
                                    If brojac = 3 Then kanal_zakrenut = acTv.Value.ToString()
                                    brojac = brojac + 1
                                Next
                            Next
                        End If

                        ' sacuvati promjenu pomocu tr.Commit();
                        tr.Commit()
                    End Using


                    ' A new dialog instance is configured before display. Its label and radio
                    ' button states depend on the two flags computed above.
                    Dim zakrenuti_kanal As New Form_zakreni_kan

                    ' Main channel: both options are enabled and the first is preselected.
                    If aktivni_kanal = True Then
                        zakrenuti_kanal.Label1.Text = "Oznacili ste glavni kanal, što želite učiniti?"
                        zakrenuti_kanal.RadioButton1.Enabled = True
                        zakrenuti_kanal.RadioButton2.Enabled = True
                        zakrenuti_kanal.RadioButton1.Checked = True

                        ' An already-rotated main channel disables the first option and forces the
                        ' second.
                        If kanal_zakrenut = "1" Then
                            zakrenuti_kanal.RadioButton1.Enabled = False
                            zakrenuti_kanal.RadioButton2.Enabled = True
                            zakrenuti_kanal.RadioButton2.Checked = True
                        End If
                    Else
                        'pronadi broj okana kanala 
                        Dim lejer_sporednog_kanala As String = oibovi_postojeceg_kanala(LEJER_GL_OBJEKTA_zakreni_kan)
                        ' The helper's result is split on ";". An upper bound below 4 means fewer
                        ' than five parts. In that case the warning about a side channel with only
                        ' two shafts is shown and the dialog is not opened.
                        Dim razdvojiKanal2() As String = lejer_sporednog_kanala.Split(";")
                        If UBound(razdvojiKanal2) < 4 Then
                            MsgBox("Nije moguće zakrenuti sporedni kanal sa samo dva okna!!!", , "ESScad - Upozorenje")
                            Exit Sub
                        End If
                        ' Side channel: only the first option is available.
                        zakrenuti_kanal.Label1.Text = "Oznacili ste sporedni kanal, što želite učiniti?"
                        zakrenuti_kanal.RadioButton1.Enabled = True
                        zakrenuti_kanal.RadioButton2.Enabled = False
                        zakrenuti_kanal.RadioButton1.Checked = True
                    End If

                    ' Shown modally through the application, so the command waits until the dialog
                    ' closes. The layer name and channel number stay in the module-level variables
                    ' while the dialog is open.
                    Bricscad.ApplicationServices.Application.ShowModalDialog(zakrenuti_kanal)
                    ' The form is disposed right after it closes, so each run of the command
                    ' creates a fresh dialog.
                    zakrenuti_kanal.Dispose()

                End If


            ' A cancelled or failed pick ends the command without touching the drawing.
            Case PromptStatus.Cancel
                Exit Sub
            Case PromptStatus.Error
                Exit Sub
        End Select
    End Sub


#End Region



End Module
