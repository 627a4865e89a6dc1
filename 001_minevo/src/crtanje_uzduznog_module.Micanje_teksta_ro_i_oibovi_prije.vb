' Works on the active BricsCAD drawing through two groups of routines. The first group moves a
' block reference found by a block name built from "ESSOroT_" and two identifiers. It then writes
' a given string into the texts inside that block's definition that carry "STAC" extended data,
' using a separate transaction for each pass so the move is committed before the texts are edited.
' The second group reads circles tagged with extended data registered as "ESScad_KANAL" plus a
' number. From each circle it takes the first stored value, a semicolon-separated string, and
' either returns it whole or looks up the entry one or two places before a given value. No state
' is shared between the functions; each one reads the active document again and builds its own
' selection filter.
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports System.Runtime.InteropServices
Imports Bricscad.EditorInput
Imports Teigha.BoundaryRepresentation
Imports System.Data.SqlClient

Partial Module crtanje_uzduznog_module
    ''' <summary>
    ''' Moves every block reference matching the name to pozicija_m, then sets stacionaza_m in the
    ''' tagged texts of its definition. It returns True when the text pass finds a BlockReference
    ''' and False otherwise, and lajer_m is never read. With no declared return type, callers
    ''' receive the Boolean as Object. Because the text is changed in the shared BlockTableRecord,
    ''' every insert of that block shows the new string.
    ''' </summary>
    Public Function MICANJE_TEKST_RO(ByVal lajer_m As String, ByVal oib_m As String, ByVal sit_id_m As String, ByVal pozicija_m As Point3d, ByVal stacionaza_m As String)
        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = doc.Database
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim entSelekt_2 As Bricscad.EditorInput.SelectionFilter
            Dim Res_2 As PromptSelectionResult
            Dim fTypeValue_2(1) As TypedValue
            Dim filterList_2 As ObjectIdCollection = New ObjectIdCollection()
            Dim acSSet_2 As SelectionSet
            ' An entity must meet both conditions: it has xdata under "ESScad", and its block name
            ' is the plain concatenation. For example, oib_m "12" and sit_id_m "7" give
            ' "ESSOroT_127", the same name that "1" and "27" produce.
            fTypeValue_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
            fTypeValue_2.SetValue(New TypedValue(DxfCode.BlockName, "ESSOroT_" + oib_m + sit_id_m), 1)
            entSelekt_2 = New Bricscad.EditorInput.SelectionFilter(fTypeValue_2)
            ' SelectAll searches the whole drawing without prompting, and when nothing matches the
            ' status is not OK, so the loop is skipped.
            Res_2 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(entSelekt_2)
            If Res_2.Status = PromptStatus.OK Then
                acSSet_2 = Res_2.Value
                filterList_2 = New ObjectIdCollection(acSSet_2.GetObjectIds)
                For Each ii_objId_2 In filterList_2
                    Dim ent_i_2 As Entity = acTrans.GetObject(ii_objId_2, OpenMode.ForWrite)
                    ' Entities returned that are not BlockReference are opened for write but left
                    ' unchanged.
                    If TypeOf (ent_i_2) Is BlockReference Then
                        Dim br_vrh = DirectCast(ent_i_2, BlockReference)
                        br_vrh.Position = pozicija_m
                    End If
                Next
            End If
            ' The move is committed on its own before the text pass starts a fresh transaction and
            ' repeats the same selection.
            acTrans.Commit()
            acTrans.Dispose()
        End Using

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim entSelekt_2 As Bricscad.EditorInput.SelectionFilter
            Dim Res_2 As PromptSelectionResult
            Dim fTypeValue_2(1) As TypedValue
            Dim filterList_2 As ObjectIdCollection = New ObjectIdCollection()
            Dim acSSet_2 As SelectionSet
            fTypeValue_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
            fTypeValue_2.SetValue(New TypedValue(DxfCode.BlockName, "ESSOroT_" + oib_m + sit_id_m), 1)
            entSelekt_2 = New Bricscad.EditorInput.SelectionFilter(fTypeValue_2)
            Res_2 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(entSelekt_2)
            If Res_2.Status = PromptStatus.OK Then
                acSSet_2 = Res_2.Value
                filterList_2 = New ObjectIdCollection(acSSet_2.GetObjectIds)
                For Each ii_objId_2 In filterList_2
                    Dim ent_i_2 As Entity = acTrans.GetObject(ii_objId_2, OpenMode.ForWrite)
                    If TypeOf (ent_i_2) Is BlockReference Then
                        Dim br_vrh = DirectCast(ent_i_2, BlockReference)
                        ' Opens the definition rather than the reference, so the DBText objects
                        ' edited below are the ones stored in the block itself.
                        Dim br As BlockTableRecord = acTrans.GetObject(br_vrh.BlockTableRecord, OpenMode.ForWrite)
                        For Each ObjID_ent As ObjectId In br
                            Dim ent As Entity = acTrans.GetObject(ObjID_ent, OpenMode.ForWrite)
                            ' The registered application table is checked for every entity, but it
                            ' is upgraded to write and given a "STAC" record only when the name is
                            ' missing, so later iterations find it with Has.
                            Dim rTable As RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                            If (rTable.Has("STAC") = False) Then
                                rTable.UpgradeOpen()
                                Dim rTableRecord As New RegAppTableRecord
                                rTableRecord.Name = "STAC"
                                rTable.Add(rTableRecord)
                                acTrans.AddNewlyCreatedDBObject(rTableRecord, True)
                            End If
                            ' Only entities that have "STAC" xdata and are DBText receive the new
                            ' string; other entities in the definition are opened for write and
                            ' left as they are.
                            Dim xd As ResultBuffer = ent.GetXDataForApplication("STAC")
                            If xd Is Nothing Then
                            Else
                                If TypeOf (ent) Is DBText Then
                                    Dim tx As DBText = DirectCast(ent, DBText)
                                    tx.TextString = stacionaza_m
                                End If
                            End If
                            ' Flags the reference as changed so it is redrawn with the edited
                            ' definition text.
                            br_vrh.RecordGraphicsModified(True)
                        Next
                        ' Commits and returns True after the first BlockReference handled, so any
                        ' further matches in the selection do not get a text pass.
                        acTrans.Commit()
                        acTrans.Dispose()
                        Return True
                    End If
                Next
            End If
            ' Reached only when the selection failed or held no BlockReference, so nothing was
            ' changed here and False follows.
            acTrans.Commit()
            acTrans.Dispose()
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Has the same two passes as MICANJE_TEKST_RO, except the move applies only to OBJECT_ID
    ''' instead of every block found by name. The text pass still locates the block through the
    ''' "ESSOroT_" name, so the moved object and the edited definition can differ. lajer_m is not
    ''' read.
    ''' </summary>
    Public Function MICANJE_TEKST_RO_OBJECT_ID(ByVal lajer_m As String, ByVal oib_m As String, ByVal sit_id_m As String, ByVal pozicija_m As Point3d, ByVal stacionaza_m As String, ByVal OBJECT_ID As ObjectId)

        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = doc.Database
        ' With ObjectId.Null the move is skipped and only the text pass runs; an id that is not a
        ' BlockReference is opened but not moved.
        If OBJECT_ID <> ObjectId.Null Then
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim ent_i_2 As Entity = acTrans.GetObject(OBJECT_ID, OpenMode.ForWrite)
                If TypeOf (ent_i_2) Is BlockReference Then
                    Dim br_vrh = DirectCast(ent_i_2, BlockReference)
                    br_vrh.Position = pozicija_m
                End If

                acTrans.Commit()
                acTrans.Dispose()
            End Using
        End If

        ' The text pass is identical to the one in MICANJE_TEKST_RO: it returns True after the
        ' first matching block reference and False when none is found.
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim entSelekt_2 As Bricscad.EditorInput.SelectionFilter
            Dim Res_2 As PromptSelectionResult
            Dim fTypeValue_2(1) As TypedValue
            Dim filterList_2 As ObjectIdCollection = New ObjectIdCollection()
            Dim acSSet_2 As SelectionSet
            fTypeValue_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 0)
            fTypeValue_2.SetValue(New TypedValue(DxfCode.BlockName, "ESSOroT_" + oib_m + sit_id_m), 1)
            entSelekt_2 = New Bricscad.EditorInput.SelectionFilter(fTypeValue_2)
            Res_2 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(entSelekt_2)
            If Res_2.Status = PromptStatus.OK Then
                acSSet_2 = Res_2.Value
                filterList_2 = New ObjectIdCollection(acSSet_2.GetObjectIds)
                For Each ii_objId_2 In filterList_2
                    Dim ent_i_2 As Entity = acTrans.GetObject(ii_objId_2, OpenMode.ForWrite)
                    If TypeOf (ent_i_2) Is BlockReference Then
                        Dim br_vrh = DirectCast(ent_i_2, BlockReference)
                        Dim br As BlockTableRecord = acTrans.GetObject(br_vrh.BlockTableRecord, OpenMode.ForWrite)
                        For Each ObjID_ent As ObjectId In br
                            Dim ent As Entity = acTrans.GetObject(ObjID_ent, OpenMode.ForWrite)
                            Dim rTable As RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                            If rTable.Has("STAC") = False Then
                                rTable.UpgradeOpen()
                                Dim rTableRecord As New RegAppTableRecord
                                rTableRecord.Name = "STAC"
                                rTable.Add(rTableRecord)
                                acTrans.AddNewlyCreatedDBObject(rTableRecord, True)
                            End If
                            Dim xd As ResultBuffer = ent.GetXDataForApplication("STAC")
                            If xd Is Nothing Then
                            Else
                                If TypeOf (ent) Is DBText Then
                                    Dim tx As DBText = DirectCast(ent, DBText)
                                    tx.TextString = stacionaza_m
                                End If
                            End If

                            br_vrh.RecordGraphicsModified(True)
                        Next
                        acTrans.Commit()
                        acTrans.Dispose()
                        Return True
                    End If
                Next
            End If
            acTrans.Commit()
            acTrans.Dispose()
        End Using
        Return False
    End Function
    ''' <summary>
    ''' Looks through every matching circle for oib_m_poslje in its stored list and returns the
    ''' entry two places before it, or "" when there is no match.
    ''' </summary>
    Public Function oib_objekta_prije(ByVal oib_m_poslje As String, ByVal broj_s As String) As String
        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = doc.Database
        Dim oib_m As String = ""
        ' Only reads are done, so the transaction is never committed and the Using block ends it.
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim entSelekt_2 As Bricscad.EditorInput.SelectionFilter
            Dim Res_2 As PromptSelectionResult
            Dim fTypeValue_2(1) As TypedValue
            Dim filterList_2 As ObjectIdCollection = New ObjectIdCollection()
            Dim acSSet_2 As SelectionSet

            ' Limits the search to circles with xdata registered as "ESScad_KANAL" followed by
            ' broj_s; for example, broj_s "3" gives "ESScad_KANAL3".
            fTypeValue_2.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            fTypeValue_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" + broj_s), 1)
            entSelekt_2 = New Bricscad.EditorInput.SelectionFilter(fTypeValue_2)
            Res_2 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(entSelekt_2)
            If Res_2.Status = PromptStatus.OK Then
                acSSet_2 = Res_2.Value
                filterList_2 = New ObjectIdCollection(acSSet_2.GetObjectIds)
                Dim xdata_m As String = ""
                For Each ii_objId_2 In filterList_2
                    Dim ent_2 As Entity = acTrans.GetObject(ii_objId_2, OpenMode.ForRead)
                    Dim i As Integer = 0
                    ' The buffer from GetXDataForApplication starts with the application name, so
                    ' position 1 is the first stored value. Because xdata_m is declared outside
                    ' the loop, a circle whose buffer has no second entry reuses the previous
                    ' circle's string.
                    Dim rb As ResultBuffer = ent_2.GetXDataForApplication("ESScad_KANAL" + broj_s)
                    ' Returns whatever has been found so far, which is "" if no earlier circle
                    ' produced a match.
                    If rb Is Nothing Then
                        acTrans.Dispose()
                        Return oib_m
                    End If
                    For Each typedVal As TypedValue In rb
                        If i = 1 Then
                            xdata_m = typedVal.Value.ToString()
                        End If
                        i += 1
                    Next
                    Dim pocistoM_0 = xdata_m
                    Dim lines = pocistoM_0.Split(";")
                    For i_2 = 0 To UBound(lines)
                        ' Each match sets the result to the entry two places earlier. For example,
                        ' with the list "A;B;C;D" and oib_m_poslje "C" at index 2, the result is
                        ' "A". Indices 0 and 1 are skipped because nothing lies two places before
                        ' them, and later matches, in this list or in later circles, overwrite
                        ' earlier ones.
                        If i_2 > 1 And lines(i_2) = oib_m_poslje Then
                            oib_m = lines(i_2 - 2)
                        End If
                    Next
                Next
            End If
        End Using
        Return oib_m
    End Function
    ''' <summary>
    ''' Returns the first stored value of the first selected circle as the whole semicolon-separated
    ''' string, without splitting it. "0;0;0" is returned when no circle matches or the first one
    ''' lacks the xdata, and a buffer with no second entry yields "".
    ''' </summary>
    Public Function VRATI_SUMU_OIBOVA(ByVal broj_s As String) As String
        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = doc.Database
        Dim oib_m As String = ""
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim entSelekt_2 As Bricscad.EditorInput.SelectionFilter
            Dim Res_2 As PromptSelectionResult
            Dim fTypeValue_2(1) As TypedValue
            Dim filterList_2 As ObjectIdCollection = New ObjectIdCollection()
            Dim acSSet_2 As SelectionSet

            fTypeValue_2.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            fTypeValue_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" + broj_s), 1)
            entSelekt_2 = New Bricscad.EditorInput.SelectionFilter(fTypeValue_2)
            Res_2 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(entSelekt_2)
            If Res_2.Status = PromptStatus.OK Then
                acSSet_2 = Res_2.Value
                filterList_2 = New ObjectIdCollection(acSSet_2.GetObjectIds)
                oib_m = ""
                For Each ii_objId_2 In filterList_2
                    Dim ent_2 As Entity = acTrans.GetObject(ii_objId_2, OpenMode.ForRead)
                    Dim i As Integer = 0
                    Dim rb As ResultBuffer = ent_2.GetXDataForApplication("ESScad_KANAL" + broj_s)
                    If rb Is Nothing Then
                        acTrans.Dispose()
                        Return "0;0;0"
                    End If
                    For Each typedVal As TypedValue In rb
                        If i = 1 Then
                            oib_m = typedVal.Value.ToString()
                        End If
                        i += 1
                    Next
                    ' Returning inside the loop means only the first circle in the order SelectAll
                    ' yields is read.
                    Return oib_m
                Next
            End If
        End Using
        Return "0;0;0"
    End Function

    ''' <summary>
    ''' Uses the same search as oib_objekta_prije, but returns the entry one place before
    ''' oib_m_poslje. It falls back to "0ESScad0" when nothing matches or a selected circle lacks
    ''' the xdata before any match.
    ''' </summary>
    Public Function oib_cijevi_prije(ByVal oib_m_poslje As String, ByVal broj_s As String) As String
        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = doc.Database
        Dim oib_m As String = "0ESScad0"
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim entSelekt_2 As Bricscad.EditorInput.SelectionFilter
            Dim Res_2 As PromptSelectionResult
            Dim fTypeValue_2(1) As TypedValue
            Dim filterList_2 As ObjectIdCollection = New ObjectIdCollection()
            Dim acSSet_2 As SelectionSet

            fTypeValue_2.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            fTypeValue_2.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" + broj_s), 1)
            entSelekt_2 = New Bricscad.EditorInput.SelectionFilter(fTypeValue_2)
            Res_2 = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(entSelekt_2)
            If Res_2.Status = PromptStatus.OK Then
                acSSet_2 = Res_2.Value
                filterList_2 = New ObjectIdCollection(acSSet_2.GetObjectIds)
                Dim xdata_m As String = ""
                For Each ii_objId_2 In filterList_2
                    Dim ent_2 As Entity = acTrans.GetObject(ii_objId_2, OpenMode.ForRead)
                    Dim i As Integer = 0
                    Dim rb As ResultBuffer = ent_2.GetXDataForApplication("ESScad_KANAL" + broj_s)
                    If rb Is Nothing Then
                        acTrans.Dispose()
                        Return oib_m
                    End If
                    For Each typedVal As TypedValue In rb
                        If i = 1 Then
                            xdata_m = typedVal.Value.ToString()
                        End If
                        i += 1
                    Next
                    Dim pocistoM_0 = xdata_m
                    Dim lines = pocistoM_0.Split(";")
                    For i_2 = 0 To UBound(lines)
                        ' Skipping index 0 keeps lines(i_2 - 1) in range. For example, with
                        ' "A;B;C" and oib_m_poslje "C" the result is "B", and the last match
                        ' across all circles wins.
                        If i_2 <> 0 And lines(i_2) = oib_m_poslje Then
                            oib_m = lines(i_2 - 1)
                        End If
                    Next

                Next
            End If
        End Using
        Return oib_m
    End Function
End Module
