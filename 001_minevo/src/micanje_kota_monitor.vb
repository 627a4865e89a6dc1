' Appends a tooltip to the cursor with the height and slope last computed by
' micanje_kota_draw_jig's WorldDraw. OnPointMonitor inspects the entities under the pointer inside
' a read-only transaction. The tooltip text is then rebuilt unconditionally, so it appears whether
' or not an entity was found. For marker code KT only the height is shown. Any exception is
' reported on the command line instead of adding a tooltip.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices

Class micanje_kota_monitor


    Public Shared Sub OnPointMonitor(sender As Object, eventArgs As Bricscad.EditorInput.PointMonitorEventArgs)


        Dim lastPickedId As ObjectId = ObjectId.Null

        Dim ed As Bricscad.EditorInput.Editor = CType(sender, Bricscad.EditorInput.Editor)
        Dim doc As Bricscad.ApplicationServices.Document = ed.Document
        Dim FS_SIT As Integer
        If ESS_SIT = "m" Then
            FS_SIT = 1
        Else : FS_SIT = 100
        End If

        Dim ptmonCtx As Bricscad.EditorInput.InputPointContext = eventArgs.Context
        Try
            Dim str_result As String = Nothing



            ' Doda informaciju za entitete koji su trenutačno pod pokazivačem
            Dim pES() As Teigha.DatabaseServices.FullSubentityPath = eventArgs.Context.GetPickedEntities()

            Dim tr As Teigha.DatabaseServices.Transaction = doc.TransactionManager.StartTransaction()
            Try


                pokazatelj_pm = 0
                ' The paths are ordered by ascending subentity index before the first usable one
                ' is searched for.
                Array.Sort(pES, New Comparison(Of Teigha.DatabaseServices.FullSubentityPath)(AddressOf EditorSample.sortByIds))

                For Each pE As Teigha.DatabaseServices.FullSubentityPath In pES

                    ' Dohvati prvi element koji je stvarno uhvaćen
                    Dim IDtS() As Teigha.DatabaseServices.ObjectId = pE.GetObjectIds()
                    If IDtS.Length > 0 Then

                        ' Only the first object id of each path is opened. A non-entity object
                        ' yields Nothing and is skipped.
                        Dim ent As DBObject = TryCast(tr.GetObject(IDtS(IDtS.GetLowerBound(0)), OpenMode.ForRead), Teigha.DatabaseServices.Entity)
                        If Not ent Is Nothing Then
                            If podatak_micanje_kota = "KT" Then
                                str_result = str_result & String.Format(vbLf) & "h= " & Math.Round(VRATI_VISINU_MICANJE_KOTA, 2) & "m"
                            Else
                                ' The height is rounded to two decimals here. The slope is shown
                                ' as stored, since the jig has already rounded it.
                                str_result = str_result & String.Format(vbLf) & "h= " & Math.Round(VRATI_VISINU_MICANJE_KOTA, 2) & "m" & vbCrLf & "i= " & vrati_pad_micanje_kota & "%"
                            End If


                            Exit For

                        End If

                    End If
                Next pE

                ' Clearing and rebuilding the text here means the tooltip no longer depends on the
                ' loop result.
                str_result = Nothing
                If podatak_micanje_kota = "KT" Then
                    str_result = str_result & String.Format(vbLf) & "h= " & Math.Round(VRATI_VISINU_MICANJE_KOTA, 2) & "m"
                Else
                    str_result = str_result & String.Format(vbLf) & "h= " & Math.Round(VRATI_VISINU_MICANJE_KOTA, 2) & "m" & vbCrLf & "i= " & vrati_pad_micanje_kota & "%"
                End If


                tr.Commit()
            Finally
                If Not tr Is Nothing Then tr.Dispose() ' Odbaciti transakciju da ne uzrokuje memory leaks 
            End Try

            ' This line is inside the outer Try, so an earlier failure skips the tooltip entirely.
            eventArgs.AppendToolTipText(str_result)

        Catch ex As System.Exception

            ed.WriteMessage(vbLf + "Error: {0}" + vbLf + "StackTrace: {1}", ex.Message, ex.StackTrace)
        End Try
    End Sub

    ' Uporedna funkcija koja uspoređuje dva podobjekt-a u petlji.
    Public Shared Function sortByIds(ByVal a As Teigha.DatabaseServices.FullSubentityPath, ByVal b As Teigha.DatabaseServices.FullSubentityPath) As Integer
        ' Orders paths by ascending subentity index, and equal indexes compare as zero.
        Return a.SubentId.Index.CompareTo(b.SubentId.Index)
    End Function

End Class
