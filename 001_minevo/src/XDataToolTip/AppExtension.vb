' Supplies a point-monitor handler that, as the cursor hovers, reads the ESScad extended data of
' the block reference under it and adds a tooltip with the node name and elevations. The document
' is locked and undo recording is suspended around a read-only transaction. Both are restored
' after the tooltip text is appended.
Option Explicit On
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Namespace XDataToolTip
Public Class AppExtension
    ''' <summary>
    ''' Casts sender to Editor and reads the picked entities from the event context, so it must be
    ''' attached to an editor's point-monitor event.
    ''' </summary>
    Public Shared Sub Editor_PointMonitorXData(ByVal sender As Object, ByVal e As PointMonitorEventArgs)
        Dim editor As Editor = CType(sender, Editor)
        Dim vDoc As Document = editor.Document
        Dim vDB As Database = vDoc.Database
        ' Undo recording stays off until the last line; the empty Catch lets that restore run
        ' after any exception raised inside the Try.
        vDB.DisableUndoRecording(True)
        Dim vdoclock As DocumentLock = vDoc.LockDocument
        Dim vaidodaci As String = ""
        Try
            Dim vPickPath As FullSubentityPath() = e.Context.GetPickedEntities()
            If vPickPath.Length <> 0 Then
                Using vTrans As Transaction = vDoc.TransactionManager.StartTransaction
                    ' Only the last picked path is examined, and each object id along it is opened
                    ' in turn.
                    Dim vLastPath As FullSubentityPath = vPickPath.Last
                    Dim OBJID As ObjectId() = vLastPath.GetObjectIds
                    If OBJID.Length > 0 Then
                        For Each temp_OBJID As ObjectId In OBJID
                            Dim vObjTemp As DBObject = vTrans.GetObject(temp_OBJID, OpenMode.ForRead)
                            If Not (vObjTemp Is Nothing) Then
                                Dim vEntTemp As Entity = CType(vObjTemp, Entity)
                                Dim vHandleStr As String = String.Format("{0}", vEntTemp.Handle)
                                ' Exact type match: a subclass of BlockReference, any other
                                ' entity, or an object without XData ends the scan of the
                                ' remaining ids.
                                If vEntTemp.GetType IsNot GetType(BlockReference) OrElse vObjTemp.XData Is Nothing Then Exit For
                                ' Reset per object, so the tooltip reflects only the last object
                                ' that reaches here.
                                vaidodaci = ""
                                Dim rb As ResultBuffer = vObjTemp.GetXDataForApplication("ESScad")
                                If rb Is Nothing Then Continue For

                                Dim Values As TypedValue() = rb.AsArray
                                ' The values were already copied into the array, so disposing the
                                ' buffer here leaves them usable.
                                rb.Dispose()

                                ' A non-string at an index or too few entries throws; the scan
                                ' then ends, and any text built so far is still shown.
                                If DirectCast(Values(2).Value, String) = "REVIZIJSKO OKNO" Then
                                    If DirectCast(Values(0).Value, String) = "ESScad" Then
                                        vaidodaci = vaidodaci & "/ESScad podaci/" & vbLf
                                        vaidodaci = vaidodaci + ("Naziv cvora: " & Values(5).Value + vbLf)
                                        vaidodaci = vaidodaci & "KT=" & Values(7).Value & " m.n.m." & vbLf
                                        If InStr(1, Values(23).Value, ";") = 0 Then
                                            vaidodaci = vaidodaci & "KU=" & Values(23).Value & " m.n.m." & vbLf
                                        Else
                                            Dim Strli As String(), ii As Integer
                                            ' For example, "120.5;119.8" yields the lines
                                            ' "KU1=120.5 m.n.m." and "KU2=119.8 m.n.m.".
                                            Strli = Values(23).Value.Split(New Char() {";"c})
                                            ii = 0
                                            For i As Integer = 0 To UBound(Strli)
                                                ii = i + 1
                                                vaidodaci = vaidodaci & "KU" + ii.ToString + "=" + Strli(i) & " m.n.m." & vbLf

                                            Next
                                        End If
                                        vaidodaci = vaidodaci & "KI=" & Values(9).Value & " m.n.m." & vbLf

                                        ' The KD line, taken from entry 24, is added only when
                                        ' entry 30 contains no semicolon.
                                        If InStr(1, Values(30).Value, ";") = 0 Then
                                            vaidodaci = vaidodaci & "KD=" & Values(24).Value & " m.n.m." & vbLf
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    End If
                    vTrans.Dispose()
                End Using
            End If
        Catch Ex As Exception
        End Try
        If vaidodaci <> "" Then
            e.AppendToolTipText(vaidodaci)
        Else
            ' An empty string is appended when no matching data was found.
            e.AppendToolTipText("")
        End If
        vdoclock.Dispose()
        vDB.DisableUndoRecording(False)
    End Sub

End Class
End Namespace
