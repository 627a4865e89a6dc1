' Lists the channels that still have profile circles and deletes the profile of a chosen channel,
' switching between the two by the shared flag PROMJENI_NAREDBU_BR_KANALA_PUBLIC. With the flag at
' 0 it reads channel ids from circle xdata, keeps those that still have circles tagged with their
' own ESScad_U id, fills each row from that channel's settings xdata, and shows f_brisprof
' modally. With the flag at 1 it resets the flag, erases the channel's circles and its tagged
' entities on the channel layer, then calls ispuni_listview_kanalima_uzduzni_brisani_uzduzni with
' the id. Both branches can run in one call, because the flag is tested again after the dialog
' closes.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Partial Module crtanje_uzduznog_module

    Public Sub bris_uzduzni()
        Dim qfield_l As New f_brisprof
        Dim acCurDb As Database
        Dim acDoc As Document
        Dim return_string, broj_kolona As String
        Dim lvi As ListViewItem = New ListViewItem

        acDoc = Application.DocumentManager.MdiActiveDocument
        acCurDb = acDoc.Database

        ' The five USERS variables are read before they are blanked, so a caller can pass values
        ' once. USERS1 is the marker, USERS2 the mode and USERS3 the channel id. Blanking them
        ' stops a later call from reading stale values.
        Dim us1 As Object = Application.GetSystemVariable("USERS1")
        Dim us2 As Object = Application.GetSystemVariable("USERS2")
        Dim us3 As Object = Application.GetSystemVariable("USERS3")
        Dim us4 As Object = Application.GetSystemVariable("USERS4")
        Dim us5 As Object = Application.GetSystemVariable("USERS5")

        Application.SetSystemVariable("USERS1", "")
        Application.SetSystemVariable("USERS2", "")
        Application.SetSystemVariable("USERS3", "")
        Application.SetSystemVariable("USERS4", "")
        Application.SetSystemVariable("USERS5", "")

        'ucitavanje liste profila
        If us1.ToString = "ESSCAD" Then PROMJENI_NAREDBU_BR_KANALA_PUBLIC = us2.ToString
        ' Only when USERS1 holds ESSCAD does USERS2 replace the flag. Otherwise the flag keeps
        ' whatever value it already had.
        If PROMJENI_NAREDBU_BR_KANALA_PUBLIC = 0 Then

            Using tr1 As Transaction = acCurDb.TransactionManager.StartTransaction()
                Dim ids As ObjectIdCollection = New ObjectIdCollection()

                Dim aTypes(1) As TypedValue
                ' Matches circles whose xdata is registered under ESScad_KANAL. The first value in
                ' that xdata holds the channel id or ids.
                aTypes(0) = New TypedValue(DxfCode.Start, "Circle,")
                aTypes(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL")

                Dim selFilter As New SelectionFilter(aTypes)
                Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                Dim dynRes As PromptSelectionResult
                dynRes = ed.SelectAll(selFilter)

                If dynRes.Status = PromptStatus.OK Then

                    Dim selSet As SelectionSet = dynRes.Value
                    ids = New ObjectIdCollection(selSet.GetObjectIds)
                    For Each selected_objects_id In ids
                        Dim acEnt As Entity = tr1.GetObject(selected_objects_id, OpenMode.ForRead)
                        ' The first TypedValue in a ResultBuffer is the application name, so index
                        ' 1 is the first stored value.
                        Dim cntXdata As Integer = 0
                        Dim rb As ResultBuffer = acEnt.GetXDataForApplication("ESScad_KANAL")
                        ' A missing buffer ends the whole routine at once. The remaining circles,
                        ' the settings pass and the dialog are all skipped.
                        If rb Is Nothing Then
                            tr1.Dispose()
                            Exit Sub
                        End If

                        ' Reset for each circle so a buffer with only the name yields an empty id,
                        ' not the previous circle's value.
                        return_string = ""
                        For Each tpv As TypedValue In rb
                            If cntXdata = 1 Then return_string = tpv.Value.ToString()

                            cntXdata = cntXdata + 1
                        Next

                        ' With no semicolon the value is a single id such as "3". Otherwise a
                        ' value like "3;7" is split and each piece is checked the same way. An id
                        ' found on several ESScad_KANAL circles is added once per circle, so the
                        ' list can hold duplicate rows.
                        If InStr(1, return_string, ";", CompareMethod.Binary) = 0 Then
                            'ok id kanala je broj
                            broj_kolona = return_string
                            'provjera ima li kanala s tim brojem
                            Dim ids2 As ObjectIdCollection = New ObjectIdCollection()
                            Dim aTypes2(1) As TypedValue
                            aTypes2(0) = New TypedValue(DxfCode.Start, "Circle,")
                            ' The channel is listed only if at least one circle carries xdata
                            ' named ESScad_U plus the id. When SelectAll finds none, its status is
                            ' not OK and no row is added.
                            aTypes2(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" + broj_kolona)
                            Dim selFilter2 As New SelectionFilter(aTypes2)
                            Dim ed2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                            Dim dynRes2 As PromptSelectionResult
                            dynRes2 = ed2.SelectAll(selFilter2)
                            If dynRes2.Status = PromptStatus.OK Then
                                ' Each row holds the text "Kanal id", then the layer colour name,
                                ' a default profile name "Kanal_id" and the default "Mjesoviti".
                                ' Subitems 2 and 3 may be replaced by the settings pass below.
                                lvi = qfield_l.ListView1.Items.Add("Kanal " + broj_kolona, 0)
                                Dim boja_naziv As String = provjera_boje_lejera("ESS_KANAL_" + broj_kolona)
                                lvi.SubItems.Add(boja_naziv)
                                lvi.SubItems.Add("Kanal_" + broj_kolona)
                                lvi.SubItems.Add("Mjesoviti")
                            End If
                        Else
                            'ok id kanala je string
                            Dim pom_array() As String
                            pom_array = return_string.Split(";"c)

                            ' Each piece, including an empty one from a trailing semicolon such as
                            ' "3;", is used as-is in the ESScad_U name.
                            For br1 = 0 To UBound(pom_array)
                                'provjera ima li kanala s tim brojem
                                Dim ids2 As ObjectIdCollection = New ObjectIdCollection()
                                Dim aTypes2(1) As TypedValue
                                aTypes2(0) = New TypedValue(DxfCode.Start, "Circle,")
                                aTypes2(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" + pom_array(br1))
                                Dim selFilter2 As New SelectionFilter(aTypes2)
                                Dim ed2 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                                Dim dynRes2 As PromptSelectionResult
                                dynRes2 = ed2.SelectAll(selFilter2)
                                If dynRes2.Status = PromptStatus.OK Then
                                    lvi = qfield_l.ListView1.Items.Add("Kanal " + pom_array(br1), 0)
                                    Dim boja_naziv As String = provjera_boje_lejera("ESS_KANAL_" + pom_array(br1))
                                    lvi.SubItems.Add(boja_naziv)
                                    lvi.SubItems.Add("Kanal_" + pom_array(br1))
                                    lvi.SubItems.Add("Mjesoviti")
                                End If
                            Next

                        End If
                    Next

                End If
                tr1.Commit()
                tr1.Dispose()
            End Using

            Dim poz As Integer
            Dim br_kanala As String


            For poz = 0 To qfield_l.ListView1.Items.Count - 1
                ' Strips the six-character "Kanal " prefix to get the id back. "Kanal 12" has
                ' length 8, so Right keeps 2 characters, "12". The rows must keep that prefix or
                ' this breaks.
                br_kanala = Microsoft.VisualBasic.Right(qfield_l.ListView1.Items(poz).SubItems(0).Text, qfield_l.ListView1.Items(poz).SubItems(0).Text.Length - 6)

                Using tr2 As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Dim ids As ObjectIdCollection = New ObjectIdCollection()

                    Dim aTypes(1) As TypedValue
                    aTypes(0) = New TypedValue(DxfCode.Start, "Circle,")
                    ' Each channel's settings live on circles registered under
                    ' ESScad_KANAL_POSTAVKE_ plus the id.
                    aTypes(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" + br_kanala)

                    Dim selFilter As New SelectionFilter(aTypes)
                    Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                    Dim dynRes As PromptSelectionResult
                    dynRes = ed.SelectAll(selFilter)

                    If dynRes.Status = PromptStatus.OK Then

                        Dim selSet As SelectionSet = dynRes.Value
                        ids = New ObjectIdCollection(selSet.GetObjectIds)
                        For Each selected_objects_id In ids
                            Dim acEnt As Entity = tr2.GetObject(selected_objects_id, OpenMode.ForRead)
                            Dim cntXdata As Integer = 0
                            Dim rb As ResultBuffer = acEnt.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" + br_kanala)
                            ' As in the first pass, a missing buffer leaves the routine before the
                            ' dialog is shown.
                            If rb Is Nothing Then
                                tr2.Dispose()
                                Exit Sub
                            End If

                            ' These defaults match what the first pass put in the row, so a buffer
                            ' shorter than four entries leaves those values in place.
                            Dim naziv_profila As String = "Kanal_" + br_kanala
                            Dim sredina_kanala As String = "Mjesoviti"
                            Dim predifinirano_kanal As String = "0"
                            ' Positions 1, 2 and 3 hold the profile name, the middle type and a
                            ' predefined flag. Only the first two are written back to the row. If
                            ' several settings circles match, the one read last wins.
                            For Each tpv As TypedValue In rb
                                If cntXdata = 1 Then naziv_profila = tpv.Value.ToString()
                                If cntXdata = 2 Then sredina_kanala = tpv.Value.ToString()
                                If cntXdata = 3 Then predifinirano_kanal = tpv.Value.ToString()

                                cntXdata = cntXdata + 1
                            Next
                            qfield_l.ListView1.Items(poz).SubItems(2).Text = naziv_profila
                            qfield_l.ListView1.Items(poz).SubItems(3).Text = sredina_kanala
                        Next

                    End If
                    tr2.Commit()
                    tr2.Dispose()
                End Using

            Next

            qfield_l.Text = "Brisanje uzduznog profila"
            ' The dialog is modal. Whatever value it leaves in the shared flag decides whether the
            ' delete block below runs in this same call.
            Application.ShowModalDialog(qfield_l)

        End If

        'sada dio s brisanjem profila
        If PROMJENI_NAREDBU_BR_KANALA_PUBLIC = 1 Then
            ' Reset first so the next call lists channels again, unless USERS2 sets the mode.
            PROMJENI_NAREDBU_BR_KANALA_PUBLIC = 0
            Dim principdefi1 As Integer = 0
            Dim prikaz_d_n As String = "0"
            Dim prikaz_d_s As String = "0"
            Dim prikaz_d_z As String = "0"
            Dim prikaz_d_i As String = "0"
            Dim prikaz_g_n As String = "0"
            Dim prikaz_g_s As String = "0"
            Dim prikaz_g_z As String = "0"
            Dim prikaz_g_i As String = "0"
            Dim prikaz_t_n As String = "0"
            Dim prikaz_t_s As String = "0"
            Dim prikaz_t_z As String = "0"
            Dim prikaz_t_i As String = "0"
            Dim vrtina_d_n As String = "0"
            Dim vrtina_d_s As String = "0"
            Dim vrtina_d_z As String = "0"
            Dim vrtina_d_i As String = "0"
            Dim vrtina_g_n As String = "0"
            Dim vrtina_g_s As String = "0"
            Dim vrtina_g_z As String = "0"
            Dim vrtina_g_i As String = "0"
            Dim vrtina_t_n As String = "0"
            Dim vrtina_t_s As String = "0"
            Dim vrtina_t_z As String = "0"
            Dim vrtina_t_i As String = "0"
            Dim prikaz_n_n As String = "0"
            Dim prikaz_n_s As String = "0"
            Dim prikaz_n_z As String = "0"
            Dim prikaz_n_i As String = "0"
            Dim vrtina_n_n As String = "0"
            Dim vrtina_n_s As String = "0"
            Dim vrtina_n_z As String = "0"
            ' Deletion happens only while ess_brisanje_kanala is 0. The id comes from
            ' SELEKTIRANI_BR_KANALA_PUBLIC, or from USERS3 when the ESSCAD marker was set.
            If ess_brisanje_kanala = 0 Then
                broj_kolona = SELEKTIRANI_BR_KANALA_PUBLIC.ToString
                If us1.ToString = "ESSCAD" Then broj_kolona = us3.ToString

                Using tr2 As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Dim ids As ObjectIdCollection = New ObjectIdCollection()

                    Dim aTypes(1) As TypedValue
                    aTypes(0) = New TypedValue(DxfCode.Start, "Circle,")
                    ' Erases every circle tagged ESScad_U plus the id. These are the same circles
                    ' whose presence put the channel in the list, so after a commit the channel no
                    ' longer appears there.
                    aTypes(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" + broj_kolona)

                    Dim selFilter As New SelectionFilter(aTypes)
                    Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                    Dim dynRes As PromptSelectionResult
                    dynRes = ed.SelectAll(selFilter)

                    If dynRes.Status = PromptStatus.OK Then
                        Dim selSet As SelectionSet = dynRes.Value
                        ids = New ObjectIdCollection(selSet.GetObjectIds)
                        For Each selected_objects_id In ids

                            ' The entity is opened for write because Erase needs write access. All
                            ' erasures take effect together when the transaction commits.
                            Dim acEnt As Entity = tr2.GetObject(selected_objects_id, OpenMode.ForWrite)
                            acEnt.Erase()
                        Next
                    End If

                    tr2.Commit()
                    tr2.Dispose()
                End Using

                Using tr1 As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Dim ids As ObjectIdCollection = New ObjectIdCollection()
                    ' Top-level filter items are combined with AND. An entity must carry xdata
                    ' registered as ESS_KANAL_id_N or ESS_KANAL_id_P (group 1001) and must also
                    ' lie on layer ESS_KANAL_id. For id 5 that is ESS_KANAL_5_N or ESS_KANAL_5_P
                    ' on layer ESS_KANAL_5. Entities on that layer without either tag are kept.
                    Dim aTypes As TypedValue() =
          New TypedValue(4) {
            New TypedValue(CInt(DxfCode.Operator), "<or"), New TypedValue(1001, "ESS_KANAL_" + broj_kolona + "_N"),
            New TypedValue(1001, "ESS_KANAL_" + broj_kolona + "_P"), New TypedValue(CInt(DxfCode.Operator), "or>"),
            New TypedValue(CInt(DxfCode.LayerName), "ESS_KANAL_" + broj_kolona)
          }

                    Dim selFilter As New SelectionFilter(aTypes)
                    Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                    Dim dynRes As PromptSelectionResult
                    dynRes = ed.SelectAll(selFilter)

                    ' When nothing matches, SelectAll does not return OK. The transaction then
                    ' commits with no changes.
                    If dynRes.Status = PromptStatus.OK Then
                        Dim selSet As SelectionSet = dynRes.Value
                        ids = New ObjectIdCollection(selSet.GetObjectIds)
                        For Each selected_objects_id In ids

                            Dim acEnt As Entity = tr1.GetObject(selected_objects_id, OpenMode.ForWrite)
                            acEnt.Erase()
                        Next
                    End If

                    tr1.Commit()
                    tr1.Dispose()

                End Using

                ' Runs only after both transactions have committed, and receives the id of the
                ' channel just cleared.
                ispuni_listview_kanalima_uzduzni_brisani_uzduzni(broj_kolona)
            End If


        End If
    End Sub

End Module
