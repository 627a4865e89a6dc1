Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices

''' <summary>
''' "Izradi element cvorista": makes a new node element from objects already drawn. The picked
''' objects go into a non-explodable block named "Vcad" + name + layer, as the element routines
''' name theirs, with its origin at the picked point. In their place comes one reference of it on
''' the current layer with the VcadShema XData the element routines write (name, profile,
''' pressure, then "0" in slots 4 to 10), so it is labelled and counted as theirs are.
''' </summary>
Public Class Form_OBJEKT
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        ' The dialog is hidden while the objects and the point are picked in the drawing.
        Me.Hide()
        Dim odabir As PromptSelectionResult = acDoc.Editor.GetSelection()
        If odabir.Status <> PromptStatus.OK Then
            Me.Close()
            Exit Sub
        End If
        Dim ppo As New PromptPointOptions(vbLf & "Oznacite tocku ubacaja elementa: ")
        Dim ppr As PromptPointResult = acDoc.Editor.GetPoint(ppo)
        If ppr.Status <> PromptStatus.OK Then
            Me.Close()
            Exit Sub
        End If

        lejer()
        IME_OBJEKTA = TextBox1.Text
        PROFIL_OBJEKTA = TextBox2.Text
        RADNI_TLAK = NumericUpDown1.Value.ToString

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForWrite)
            ' A new element takes a name that no element block of this layer has yet.
            If acBlkTbl.Has("Vcad" + IME_OBJEKTA + IME_LEJERA) Then
                acDoc.Editor.WriteMessage(vbLf & "Element " & IME_OBJEKTA & " vec postoji.")
                Me.Close()
                Exit Sub
            End If
            Dim acBlkTblRec As New BlockTableRecord()
            acBlkTblRec.Name = "Vcad" + IME_OBJEKTA + IME_LEJERA
            acBlkTblRec.Explodable = False
            ' With the origin at the picked point, the objects keep their drawing coordinates and
            ' a reference at that point shows them where they were.
            acBlkTblRec.Origin = ppr.Value
            acBlkTbl.Add(acBlkTblRec)
            acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)
            For Each id As ObjectId In odabir.Value.GetObjectIds()
                Dim acEnt As Entity = acTrans.GetObject(id, OpenMode.ForWrite)
                Dim kopija As Entity = acEnt.Clone()
                acBlkTblRec.AppendEntity(kopija)
                acTrans.AddNewlyCreatedDBObject(kopija, True)
                acEnt.Erase()
            Next

            Dim acRegAppTbl As RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForWrite)
            If acRegAppTbl.Has("VcadShema") = False Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = "VcadShema"
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            Dim blkRef As New BlockReference(ppr.Value, acBlkTbl(acBlkTblRec.Name))
            blkRef.XData = New ResultBuffer(New TypedValue(1001, "VcadShema"), New TypedValue(1000, IME_OBJEKTA),
                                            New TypedValue(1000, PROFIL_OBJEKTA), New TypedValue(1000, RADNI_TLAK),
                                            New TypedValue(1000, "0"), New TypedValue(1000, "0"), New TypedValue(1000, "0"),
                                            New TypedValue(1000, "0"), New TypedValue(1000, "0"), New TypedValue(1000, "0"),
                                            New TypedValue(1000, "0"))
            blkRef.SetDatabaseDefaults(acCurDb)
            blkRef.Layer = IME_LEJERA
            Dim acModel As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            acModel.AppendEntity(blkRef)
            acTrans.AddNewlyCreatedDBObject(blkRef, True)
            acTrans.Commit()
        End Using
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
