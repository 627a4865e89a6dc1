Option Explicit On
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Public Class Class_tri
    ''' <summary>
    ''' Designed terrain (CP_UREDENI_TEREN) from selected polyface meshes.
    ''' </summary>
    Public Shared Sub ESStriangulate_uredeni_teren_pomocu_polyfacemesh()
        teren_pomocu_polyfacemesh("CP_UREDENI_TEREN", 2)
    End Sub

    ''' <summary>
    ''' Existing terrain (CP_POSTOJECI_TEREN) from selected polyface meshes.
    ''' </summary>
    Public Shared Sub ESStriangulate_postojeci_teren_pomocu_polyfacemesh()
        teren_pomocu_polyfacemesh("CP_POSTOJECI_TEREN", 3)
    End Sub

    ''' <summary>
    ''' Existing terrain (CP_POSTOJECI_TEREN) from selected text labels, as the designed terrain.
    ''' </summary>
    Public Shared Sub ESSTriangulate_postojeci_teren_TEKST()
        ESSTriangulate_uredeni_teren_tekst("CP_POSTOJECI_TEREN", 3)
    End Sub

    ''' <summary>
    ''' Designed terrain (CP_UREDENI_TEREN) from selected blocks, as the existing terrain.
    ''' </summary>
    Public Shared Sub ESSTriangulate_uredeni_teren_BLOK()
        ESSTriangulate_postojeci_teren_blok("CP_UREDENI_TEREN", 2)
    End Sub

    ''' <summary>
    ''' The faces of the selected polyface meshes become the terrain's 3D faces on lejer, as the
    ''' triangulations write theirs; a face with four corners is split into two triangles. The meshes stay.
    ''' </summary>
    Private Shared Sub teren_pomocu_polyfacemesh(ByVal lejer As String, ByVal boja As Short)
        Dim dokument As Document = Application.DocumentManager.MdiActiveDocument
        Dim baza As Database = dokument.Database
        Dim edita As Editor = dokument.Editor
        Dim optext As New PromptSelectionOptions
        Dim filterType(0) As TypedValue
        filterType.SetValue(New TypedValue(0, "POLYLINE"), 0)
        optext.MessageForAdding = "Oznaci polyface mesh:"
        optext.AllowDuplicates = False
        Dim SSmain As PromptSelectionResult = edita.GetSelection(optext, New SelectionFilter(filterType))
        If SSmain.Status <> PromptStatus.OK Then Exit Sub
        Using TRansACC As Transaction = baza.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable = TRansACC.GetObject(baza.BlockTableId, OpenMode.ForRead, False)
            Dim acBlkTblRec As BlockTableRecord = TRansACC.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)
            kreiraj_lejer_sa_zadanom_bojom(lejer, boja)
            Module1.provjera_SP_lejera(lejer)
            For Each id As ObjectId In SSmain.Value.GetObjectIds()
                Dim acPolyFaceMesh As PolyFaceMesh = TryCast(TRansACC.GetObject(id, OpenMode.ForRead), PolyFaceMesh)
                If acPolyFaceMesh Is Nothing Then Continue For
                Dim acDbObjColl As New DBObjectCollection
                acPolyFaceMesh.Explode(acDbObjColl)
                For Each acDbObj As DBObject In acDbObjColl
                    Dim plohe As New List(Of Entity) From {acDbObj}
                    Dim acFace As Face = TryCast(acDbObj, Face)
                    ' a face with four corners becomes the triangles (1,2,3) and (1,3,4)
                    If acFace IsNot Nothing AndAlso Not acFace.GetVertexAt(3).Equals(acFace.GetVertexAt(2)) Then
                        Dim acFace2 As Face = acFace.Clone()
                        acFace2.SetVertexAt(1, acFace.GetVertexAt(2))
                        acFace2.SetVertexAt(2, acFace.GetVertexAt(3))
                        acFace.SetVertexAt(3, acFace.GetVertexAt(2))
                        plohe.Add(acFace2)
                    End If
                    For Each acEntity As Entity In plohe
                        acEntity.SetDatabaseDefaults(baza)
                        acEntity.Layer = lejer
                        acBlkTblRec.AppendEntity(acEntity)
                        TRansACC.AddNewlyCreatedDBObject(acEntity, True)
                    Next
                Next
            Next
            TRansACC.Commit()
        End Using
    End Sub
End Class
