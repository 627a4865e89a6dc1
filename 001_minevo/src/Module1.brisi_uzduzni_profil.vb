' Erases, from the active drawing, the entities tied to the channel number passed in, in two
' separate transactions. The first pass deletes circles carrying extended data under "ESScad_U"
' plus the number. The second pass deletes every entity on layer "ESS_KANAL_" plus the number that
' carries extended data under that name with "_N" or "_P" appended. Each pass builds a selection
' filter, searches the whole database with SelectAll, opens each hit for write, erases it and
' commits. The first pass is therefore committed before the second starts.
Imports System.Runtime.InteropServices
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.PlottingServices
Imports Bricscad.Runtime
Imports Bricscad.Windows
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.LayerManagement
Imports Teigha.PlottingServices
Imports Teigha.Runtime
Imports System
Imports System.Data.OleDb
Imports System.Math


Partial Module Module1
    ''' <summary>
    ''' broj_s is concatenated verbatim into every application and layer name. The function has no
    ''' return type and no Return statement, so callers get Nothing.
    ''' </summary>
    Public Function brisi_uzduzni_profil(broj_s As String)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim objid As ObjectId
            Dim acObjIdColl As New ObjectIdCollection()
            Dim acTypValAr(1) As TypedValue
            acTypValAr.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            ' Matches only circles carrying extended data under this application name, so channel
            ' "3" gives "ESScad_U3".
            acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_U" & broj_s), 1)

            Dim acSelFtrU As SelectionFilter = New SelectionFilter(acTypValAr)
            Dim acSSPrompt As Editor
            acSSPrompt = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll scans the whole drawing without prompting the user. When nothing matches,
            ' the status is not OK, the loop is skipped and the empty transaction still commits.
            Dim acSSPromptStatus As PromptSelectionResult = acSSPrompt.SelectAll(acSelFtrU)

            ' Check the status of the PromptSelectionResult object
            ' If the status is set to PromptStatus.OK, objects were
            ' found
            If acSSPromptStatus.Status = PromptStatus.OK Then
                Dim acSSet As SelectionSet = acSSPromptStatus.Value
                acObjIdColl = New ObjectIdCollection(acSSet.GetObjectIds())

                For Each objid In acObjIdColl
                    ' Erase needs the entity opened for write inside this transaction; the erase
                    ' only takes effect when Commit runs.
                    Dim acEnt As Entity = acTrans.GetObject(objid, OpenMode.ForWrite)
                    acEnt.Erase()
                Next
            End If
            acTrans.Commit()
            acTrans.Dispose()
        End Using

        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim objid As ObjectId
            Dim acObjIdColl1 As New ObjectIdCollection()
            Dim acTypValAr(4) As TypedValue
            ' The "<or"/"or>" pair lets either application name satisfy the extended-data test,
            ' while the layer test after it must also hold. For channel "3", an entity on
            ' ESS_KANAL_3 with ESS_KANAL_3_P data is erased, but the same data on another layer is
            ' not.
            acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "<or"), 0)
            acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & broj_s & "_N"), 1)
            acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESS_KANAL_" & broj_s & "_P"), 2)
            acTypValAr.SetValue(New TypedValue(DxfCode.Operator, "or>"), 3)
            acTypValAr.SetValue(New TypedValue(DxfCode.LayerName, "ESS_KANAL_" & broj_s), 4)

            Dim acSelFtrN As SelectionFilter = New SelectionFilter(acTypValAr)
            Dim acSSPrompt As Editor
            acSSPrompt = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            Dim acSSPromptStatus As PromptSelectionResult = acSSPrompt.SelectAll(acSelFtrN)

            ' Check the status of the PromptSelectionResult object
            ' If the status is set to PromptStatus.OK, objects were
            ' found
            If acSSPromptStatus.Status = PromptStatus.OK Then
                Dim acSSet As SelectionSet = acSSPromptStatus.Value
                acObjIdColl1 = New ObjectIdCollection(acSSet.GetObjectIds())

                For Each objid In acObjIdColl1
                    Dim acEnt As Entity = acTrans.GetObject(objid, OpenMode.ForWrite)
                    acEnt.Erase()
                Next
            End If
            ' This commit is independent of the first, so the circles stay deleted even if this
            ' pass throws.
            acTrans.Commit()
            acTrans.Dispose()
        End Using


    End Function
End Module
