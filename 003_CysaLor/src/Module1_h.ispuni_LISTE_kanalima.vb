Imports Autodesk.AutoCAD.Geometry 'Point3d
Imports Autodesk.AutoCAD.DatabaseServices 'Database
Imports Autodesk.AutoCAD.EditorInput 'PromptStatus

Imports Autodesk.AutoCAD.ApplicationServices 'Application

Partial Module Module1_h
    ''' <summary>
    ''' Rebuilds the shared lists from the channel markers in the active drawing. All six lists must
    ''' already exist, because Clear on a list that was never created throws. After the run,
    ''' LISTA_BROJEVA, LISTA_IMENA and LISTA_TIPA hold one entry per channel at the same index.
    ''' LISTA_IMENA_OKNA_IMENA and LISTA_IMENA_OKNA hold one channel name and manhole name pair per
    ''' index.
    ''' </summary>
    Public Sub ispuni_LISTE_kanalima()

        Dim odg As New System.Windows.Forms.ListViewItem

        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' The lists are emptied before the document is read, so if the run stops early they keep
        ' only what this run added.
        LISTA_BROJEVA.Clear()
        LISTA_IMENA.Clear()
        LISTA_TIPA.Clear()

        LISTA_IMENA_OKNA_IMENA.Clear()
        LISTA_IMENA_OKNA.Clear()
        ' LISTA_TOCAKA_OKNA is only cleared here and gets no entries in this routine.
        LISTA_TOCAKA_OKNA.Clear()

        ' The lock is needed because this routine can write to the drawing: it may add a
        ' registered application, a circle and its XData.
        Using Dokument_zakljucan As DocumentLock = doc.LockDocument
            Using acTrans As Transaction = db.TransactionManager.StartTransaction
                Dim IDs As New ObjectIdCollection 'lista objekata koje daje selection filter 
                Dim looper As ObjectId 'svaki objekt iz IDs

                'postavi filter znamo da su projekti u luposu , zvani kanali)
                Dim aTypes1(0 To 1) As TypedValue 'surovi tip
                '1. parametar UDxf kod
                '2. parametar samā vrijednost
                aTypes1.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                ' Only circles that carry XData under this application name are picked up, so each
                ' one found is a channel marker.
                aTypes1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL"), 1)
                Dim sfilt As New Autodesk.AutoCAD.EditorInput.SelectionFilter(aTypes1)
                Dim Etan As Autodesk.AutoCAD.EditorInput.Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
                ' SelectAll searches the whole drawing without prompting the user. Any status
                ' other than OK, such as when nothing matches, skips straight to the commit and
                ' leaves the lists empty.
                Dim rez As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = Etan.SelectAll(sfilt)
                If rez.Status = PromptStatus.OK Then
                    Dim sset As Autodesk.AutoCAD.EditorInput.SelectionSet = rez.Value
                    IDs = New ObjectIdCollection(sset.GetObjectIds) 'pun skup je odabranih objekata
                    For Each looper In IDs 'ovo vrati id da se veže na dokument a ne id pada to 
                        Dim objekt As Entity = acTrans.GetObject(looper, OpenMode.ForRead) 'varijabla ubaci ZVANO HraSet
                        'evo sad .....
                        'nadi ako postoji XD i ispuni LIST? sa brojevima kanala
                        Dim broj_uno As Integer = 0
                        ' Under this marker the XData is the application name at index 0 followed
                        ' by the channel value. That is why index 1 is read below.
                        Dim xdK As ResultBuffer = objekt.GetXDataForApplication("ESScad_KANAL")
                        If xdK Is Nothing Then
                            ' Disposing the transaction before it is committed rolls back every
                            ' settings record created earlier in this run. The lists keep whatever
                            ' was already added to them.
                            acTrans.Dispose() : Exit Sub
                        End If
                        Dim zapis_kanala = ""
                        For Each rb As TypedValue In xdK
                            If broj_uno = 1 Then
                                zapis_kanala = rb.Value.ToString 'evo nadi to mu na prvoj kordinati   
                            End If
                            broj_uno += 1
                        Next
                        'ovog gore je malo ispravljao jer mi ništo nije bilo ok , i tako me spašava pojene
                        If InStr(1, zapis_kanala, ";") = 0 Then '--znači nije indeksirani kanal ...
                            zapis_kanala = zapis_kanala 'evo njegov broj (npr. 1)

                            ' An empty value adds nothing to any list.
                            If zapis_kanala <> "" Then 'mjesovit

                                'evo i vec napravi...ovara ako postoji kanal
                                Dim ime_kanala = "Kanal_" & zapis_kanala

                                ' These are the defaults used when no settings record exists. For
                                ' channel "3" they are the name "Kanal_3", the type "Mjesoviti"
                                ' and the size "0".
                                Dim vrsta_kanala_string = "Mjesoviti"
                                Dim velicina_kanala_string = "0"
                                Dim IDs22 As New ObjectIdCollection 'lista objekata koje daje selection filter 
                                Dim looper22 As ObjectId 'svaki objekt iz IDs

                                'postavi filter znamo da su projekti u luposu , zvani kanali)
                                Dim aTypes22(0 To 1) As TypedValue 'surovi tip
                                '1. parametar UDxf
                                '2. parametar samā vrijednost
                                aTypes22.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                                ' Each channel has its own application name. Channel "3" looks for
                                ' "ESScad_KANAL_POSTAVKE_3".
                                aTypes22.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & zapis_kanala), 1)
                                Dim sfilt22 As New Autodesk.AutoCAD.EditorInput.SelectionFilter(aTypes22)
                                Dim Etan22 As Autodesk.AutoCAD.EditorInput.Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim rez22 As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = Etan22.SelectAll(sfilt22)
                                If rez22.Status = PromptStatus.OK Then
                                    Dim sset22 As Autodesk.AutoCAD.EditorInput.SelectionSet = rez22.Value
                                    IDs22 = New ObjectIdCollection(sset22.GetObjectIds) 'pun skup je odabranih objekata
                                    For Each looper22 In IDs22 'ovo vrati id da se veže na dokument a ne id pada to 
                                        Dim objekt22 As Entity = acTrans.GetObject(looper22, OpenMode.ForRead) 'varijabla ubaci ZVANO HraSet
                                        'evo sad .....
                                        'nadi ako postoji XD i ispuni LIST? sa brojevima kanala
                                        Dim broj_uno2 As Integer = 0
                                        ' The settings XData layout is: index 0 the application
                                        ' name, 1 the channel name, 2 the type, 3 the size. If
                                        ' several settings circles exist for one channel, the last
                                        ' one read sets the values.
                                        Dim xdK22 As ResultBuffer = objekt22.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & zapis_kanala)
                                        If xdK22 Is Nothing Then
                                            acTrans.Dispose() : Exit Sub
                                        End If

                                        For Each rb22 As TypedValue In xdK22
                                            If broj_uno2 = 1 Then
                                                ime_kanala = rb22.Value.ToString
                                            End If

                                            If broj_uno2 = 2 Then
                                                vrsta_kanala_string = rb22.Value.ToString
                                            End If
                                            If broj_uno2 = 3 Then
                                                velicina_kanala_string = rb22.Value.ToString
                                            End If

                                            broj_uno2 += 1

                                        Next

                                    Next

                                Else
                                    'evo napravi ako treba :D
                                    'prvo napravi u projektima
                                    Dim bTable2 As BlockTable
                                    bTable2 = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                                    Dim bTableRec As BlockTableRecord
                                    ' Model space is opened for write because the new settings
                                    ' circle is appended to it.
                                    bTableRec = acTrans.GetObject(bTable2.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                                    Dim rat2 As RegAppTable = acTrans.GetObject(db.RegAppTableId, OpenMode.ForRead)
                                    ' The application name must be registered before XData under
                                    ' it can be attached to an entity. UpgradeOpen is needed
                                    ' because the table was opened for read.
                                    If rat2.Has("ESScad_KANAL_POSTAVKE_" & zapis_kanala) = False Then
                                        rat2.UpgradeOpen()
                                        Dim ratr2 As New RegAppTableRecord
                                        ratr2.Name = "ESScad_KANAL_POSTAVKE_" & zapis_kanala
                                        rat2.Add(ratr2)
                                        acTrans.AddNewlyCreatedDBObject(ratr2, True)
                                    End If

                                    'cirkle je sada novi prsten varijabla
                                    Dim cir As New Circle
                                    cir.SetDatabaseDefaults(db)
                                    'već ima unutra praznu table
                                    cir.Center = New Point3d(0, 0, 0)
                                    ' The settings circle is hidden and placed at the origin. It
                                    ' serves only as a carrier for the XData. Layer "ESS_RO" has
                                    ' to exist in the drawing, or assigning it fails.
                                    cir.Radius = 2
                                    cir.Visible = False
                                    cir.Layer = "ESS_RO"
                                    bTableRec.AppendEntity(cir)
                                    acTrans.AddNewlyCreatedDBObject(cir, True)

                                    'ovo je xdata veža sve ostalo
                                    Dim acXdTypedValueList2(0 To 3) As TypedValue
                                    acXdTypedValueList2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & zapis_kanala), 0)

                                    acXdTypedValueList2.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ime_kanala), 1)
                                    acXdTypedValueList2.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_kanala_string), 2)
                                    ' The new record stores the defaults in the same index order
                                    ' that the reading loop above expects. A later run will read
                                    ' back exactly these values.
                                    acXdTypedValueList2.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, velicina_kanala_string), 3)
                                    '------------------------------

                                    Dim acRb2 As New ResultBuffer(acXdTypedValueList2)
                                    ' The circle and its XData are kept only if the outer
                                    ' transaction reaches Commit.
                                    cir.XData = acRb2


                                End If


                                'napravi preko validacije u trobjektu :D

                                'evo napravi preko validacije u trobjektu :D

                                '------------------ugodnost podjednako iznad plafona je horla dodatak 

                                Dim broj As Integer = 0 'ako ima jedan ostali 0

                                Using acTransT1 As Transaction = db.TransactionManager.StartTransaction 'ovo ide u transakciju velika ''

                                    Dim IDsT As New ObjectIdCollection 'lista objekata koje daje selection filter 
                                    Dim looperT1 As ObjectId 'svaki objekt iz IDs

                                    'poaigum i pronadi ovo 
                                    Dim aTypesT1(0 To 1) As TypedValue 'surovi tip
                                    '1. parametar UDxf
                                    '2. parametar samā vrijednost
                                    aTypesT1.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                                    ' Checks whether any circle carries XData under "ESScad_U"
                                    ' plus the channel number. If one does, broj is set to 1.
                                    aTypesT1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" & zapis_kanala), 1)
                                    Dim sfiltT1 As New Autodesk.AutoCAD.EditorInput.SelectionFilter(aTypesT1)
                                    Dim EtanT1 As Autodesk.AutoCAD.EditorInput.Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
                                    Dim rezT1 As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = Etan.SelectAll(sfiltT1)
                                    If rezT1.Status = PromptStatus.OK Then
                                        broj = 1
                                    End If

                                    acTransT1.Dispose() '...valjda ga moram resetirati 
                                End Using
                                'evo provjera gore je trobjekt u tlocrtu....

                                LISTA_BROJEVA.Add(zapis_kanala) 'zapis_kanala = jedna cifra
                                ' These three Add calls must stay together so that the three lists
                                ' stay index-aligned.
                                LISTA_IMENA.Add(ime_kanala) 'string ima
                                LISTA_TIPA.Add(vrsta_kanala_string)

                                ' The result is split on ";". Entries that start with "R" are
                                ' treated as manholes. An empty result splits into a single empty
                                ' entry, which adds nothing.
                                Dim oibovi = oibovi_postojeceg_kanala(zapis_kanala)
                                Dim oib_niz = oibovi.Split(";")
                                For indeks_oib = 0 To UBound(oib_niz)
                                    'evo ga provjeri da li je ro
                                    If Left(oib_niz(indeks_oib), 1) = "R" Then
                                        'evo to je bio ro 
                                        Dim imero As String = SAZNAJ_IME_RO_A(oib_niz(indeks_oib), zapis_kanala)
                                        ' The channel name is added once for every manhole on that
                                        ' channel. For a channel with manholes R1 and R2,
                                        ' "Kanal_3" appears twice, next to each manhole's name.
                                        LISTA_IMENA_OKNA_IMENA.Add(ime_kanala)
                                        LISTA_IMENA_OKNA.Add(imero)
                                    End If
                                Next

                            End If


                        Else

                            ' A marker with several channels is split and each number is handled
                            ' like a single channel. For example, "2;5" gives channels "2" and
                            ' "5", each with its own settings record and list entries.
                            Dim kanali_niz = zapis_kanala.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                            For indeks_kanala = 0 To UBound(kanali_niz)
                                'evo ga sa OIBOvima iz 

                                Dim ime_kanala = "Kanal_" & kanali_niz(indeks_kanala)
                                Dim vrsta_kanala_string = "Mjesoviti"
                                Dim velicina_kanala_string = "0"


                                Dim IDs22 As New ObjectIdCollection 'lista objekata koje daje selection filter 
                                Dim looper22 As ObjectId 'svaki objekt iz IDs

                                'postavi filter znamo da su projekti u luposu , zvani kanali)
                                Dim aTypes22(0 To 1) As TypedValue 'surovi tip
                                '1. parametar UDxf
                                '2. parametar samā vrijednost
                                aTypes22.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                                ' The settings application name is built from the single channel
                                ' number, not from the whole "2;5" value.
                                aTypes22.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & kanali_niz(indeks_kanala)), 1)
                                Dim sfilt22 As New Autodesk.AutoCAD.EditorInput.SelectionFilter(aTypes22)
                                Dim Etan22 As Autodesk.AutoCAD.EditorInput.Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim rez22 As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = Etan22.SelectAll(sfilt22)
                                If rez22.Status = PromptStatus.OK Then
                                    Dim sset22 As Autodesk.AutoCAD.EditorInput.SelectionSet = rez22.Value
                                    IDs22 = New ObjectIdCollection(sset22.GetObjectIds) 'pun skup je odabranih objekata
                                    For Each looper22 In IDs22 'ovo vrati id da se veže na dokument a ne id pada to 
                                        Dim objekt22 As Entity = acTrans.GetObject(looper22, OpenMode.ForRead) 'varijabla ubaci ZVANO HraSet
                                        'evo sad .....
                                        'nadi ako postoji XD i ispuni LIST? sa brojevima kanala
                                        Dim broj_uno2 As Integer = 0
                                        ' The same index layout applies as for a single channel: 1
                                        ' name, 2 type, 3 size.
                                        Dim xdK22 As ResultBuffer = objekt22.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & kanali_niz(indeks_kanala))
                                        If xdK22 Is Nothing Then
                                            ' Disposing the transaction here also rolls back every
                                            ' settings record created earlier in this run.
                                            acTrans.Dispose() : Exit Sub
                                        End If

                                        For Each rb22 As TypedValue In xdK22
                                            If broj_uno2 = 1 Then
                                                ime_kanala = rb22.Value.ToString
                                            End If

                                            If broj_uno2 = 2 Then
                                                vrsta_kanala_string = rb22.Value.ToString
                                            End If
                                            If broj_uno2 = 3 Then
                                                velicina_kanala_string = rb22.Value.ToString
                                            End If

                                            broj_uno2 += 1

                                        Next
                                    Next
                                Else
                                    'evo napravi ako treba :D
                                    'prvo napravi u projektima
                                    Dim bTable2 As BlockTable
                                    bTable2 = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                                    Dim bTableRec As BlockTableRecord
                                    bTableRec = acTrans.GetObject(bTable2.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                                    Dim rat2 As RegAppTable = acTrans.GetObject(db.RegAppTableId, OpenMode.ForRead)
                                    ' The name is registered before the XData below uses it, just
                                    ' as in the single-channel branch.
                                    If rat2.Has("ESScad_KANAL_POSTAVKE_" & kanali_niz(indeks_kanala)) = False Then
                                        rat2.UpgradeOpen()
                                        Dim ratr2 As New RegAppTableRecord
                                        ratr2.Name = "ESScad_KANAL_POSTAVKE_" & kanali_niz(indeks_kanala)
                                        rat2.Add(ratr2)
                                        acTrans.AddNewlyCreatedDBObject(ratr2, True)
                                    End If

                                    'cirkle je sada novi prsten varijabla
                                    Dim cir As New Circle
                                    cir.SetDatabaseDefaults(db)
                                    'već ima unutra praznu table
                                    cir.Center = New Point3d(0, 0, 0)
                                    cir.Radius = 2
                                    cir.Visible = False
                                    ' Layer "ESS_RO" must exist in the drawing, as in the
                                    ' single-channel branch.
                                    cir.Layer = "ESS_RO"
                                    bTableRec.AppendEntity(cir)
                                    acTrans.AddNewlyCreatedDBObject(cir, True)

                                    'ovo je xdata veža sve ostalo
                                    Dim acXdTypedValueList2(0 To 3) As TypedValue
                                    acXdTypedValueList2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & kanali_niz(indeks_kanala)), 0)

                                    acXdTypedValueList2.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ime_kanala), 1)
                                    acXdTypedValueList2.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, vrsta_kanala_string), 2)
                                    acXdTypedValueList2.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, velicina_kanala_string), 3)
                                    '------------------------------

                                    Dim acRb2 As New ResultBuffer(acXdTypedValueList2)
                                    ' The new record is written in the same index order that the
                                    ' reading loop expects.
                                    cir.XData = acRb2

                                End If

                                'evo
                                '------------------ugodnost podjednako iznad plafona je horla dodatak 
                                Dim broj As Integer = 0 'ako ima jedan ostali 0

                                Using acTransT1 As Transaction = db.TransactionManager.StartTransaction 'ovo ide u transakciju velika ''

                                    Dim IDsT As New ObjectIdCollection 'lista objekata koje daje selection filter 
                                    Dim looperT1 As ObjectId 'svaki objekt iz IDs

                                    'poaigum i pronadi ovo 
                                    Dim aTypesT1(0 To 1) As TypedValue 'surovi tip
                                    '1. parametar UDxf
                                    '2. parametar samā vrijednost
                                    aTypesT1.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                                    ' Same presence check as in the single-channel branch, using
                                    ' only this channel's number.
                                    aTypesT1.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" & kanali_niz(indeks_kanala)), 1)
                                    Dim sfiltT1 As New Autodesk.AutoCAD.EditorInput.SelectionFilter(aTypesT1)
                                    Dim EtanT1 As Autodesk.AutoCAD.EditorInput.Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
                                    Dim rezT1 As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = Etan.SelectAll(sfiltT1)
                                    If rezT1.Status = PromptStatus.OK Then
                                        broj = 1
                                    End If

                                    acTransT1.Dispose() '...valjda ga moram resetirati 
                                End Using
                                'evo provjera gore je trobjekt u tlocrtu....



                                LISTA_BROJEVA.Add(kanali_niz(indeks_kanala)) 'zapis_kanala = jedna cifra
                                ' These Add calls must stay together with the LISTA_BROJEVA entry
                                ' just above so the lists stay index-aligned.
                                LISTA_IMENA.Add(ime_kanala) 'string ima
                                LISTA_TIPA.Add(vrsta_kanala_string)

                                ' Manholes are looked up per channel number, so a manhole that
                                ' appears on channels 2 and 5 is listed once under each channel's
                                ' name.
                                Dim oibovi = oibovi_postojeceg_kanala(kanali_niz(indeks_kanala))
                                Dim oib_niz2 = oibovi.Split(";")
                                For indeks_oib2 = 0 To UBound(oib_niz2)
                                    'evo ga provjeri da li je ro
                                    If Left(oib_niz2(indeks_oib2), 1) = "R" Then
                                        'evo to je bio ro 
                                        Dim imero As String = SAZNAJ_IME_RO_A(oib_niz2(indeks_oib2), kanali_niz(indeks_kanala))
                                        LISTA_IMENA_OKNA_IMENA.Add(ime_kanala)
                                        LISTA_IMENA_OKNA.Add(imero)
                                    End If
                                Next


                            Next

                        End If

                    Next


                End If
                ' Committing keeps every settings circle and registered application created in
                ' this run. The lists are already filled at this point either way.
                acTrans.Commit()
                acTrans.Dispose()
            End Using
        End Using
    End Sub

End Module
