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

    ''' <summary>
    ''' ESSKORIGIRAJTROKUT: two picked faces of a terrain model (CP_POSTOJECI_TEREN or CP_UREDENI_TEREN)
    ''' that share an edge become the two faces on the other diagonal of their quadrilateral; each keeps
    ''' its layer, the corners their heights. Faces of two terrains, and a quadrilateral that is not
    ''' convex in plan (the new diagonal would leave it), are refused.
    ''' </summary>
    Public Shared Sub korigiraj_trokut()
        Dim dokument As Document = Application.DocumentManager.MdiActiveDocument
        Dim edita As Editor = dokument.Editor
        Using TRansACC As Transaction = dokument.Database.TransactionManager.StartTransaction()
            Dim plohe(1) As Face
            For k As Integer = 0 To 1
                Dim peo As New PromptEntityOptions(vbLf & If(k = 0, "Oznacite prvi trokut terena:", "Oznacite drugi trokut terena:"))
                peo.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
                peo.AddAllowedClass(GetType(Face), True)
                Dim per As PromptEntityResult = edita.GetEntity(peo)
                If per.Status <> PromptStatus.OK Then Exit Sub
                plohe(k) = TRansACC.GetObject(per.ObjectId, OpenMode.ForWrite)
                If plohe(k).Layer <> "CP_POSTOJECI_TEREN" And plohe(k).Layer <> "CP_UREDENI_TEREN" Then
                    MsgBox("Oznaceni objekt nije trokut digitalnog modela terena!", , "ESScad - Upozorenje")
                    Exit Sub
                End If
            Next
            If plohe(0).Layer <> plohe(1).Layer Then
                MsgBox("Oznaceni trokuti nisu na istom terenu!", , "ESScad - Upozorenje")
                Exit Sub
            End If
            Dim a As Integer = kut_izvan(plohe(0), plohe(1))
            Dim b As Integer = kut_izvan(plohe(1), plohe(0))
            If a < 0 Or b < 0 Then
                MsgBox("Oznaceni trokuti nemaju zajednicku stranicu!", , "ESScad - Upozorenje")
                Exit Sub
            End If
            ' the quadrilateral A, S1, B, S2 around the common edge S1-S2: the faces become A-S1-B and A-B-S2
            Dim tA As Point3d = plohe(0).GetVertexAt(a)
            Dim tS1 As Point3d = plohe(0).GetVertexAt((a + 1) Mod 3)
            Dim tS2 As Point3d = plohe(0).GetVertexAt((a + 2) Mod 3)
            Dim tB As Point3d = plohe(1).GetVertexAt(b)
            ' S1 and S2 must lie on either side of the new diagonal A-B in plan
            Dim strana1 As Double = (tB.X - tA.X) * (tS1.Y - tA.Y) - (tB.Y - tA.Y) * (tS1.X - tA.X)
            Dim strana2 As Double = (tB.X - tA.X) * (tS2.Y - tA.Y) - (tB.Y - tA.Y) * (tS2.X - tA.X)
            If strana1 * strana2 >= 0 Then
                MsgBox("Oznaceni trokuti ne cine konveksan cetverokut, dijagonala se ne moze okrenuti!", , "ESScad - Upozorenje")
                Exit Sub
            End If
            Dim kutovi()() As Point3d = {New Point3d() {tA, tS1, tB, tB}, New Point3d() {tA, tB, tS2, tS2}}
            For k As Integer = 0 To 1
                For i As Short = 0 To 3
                    plohe(k).SetVertexAt(i, kutovi(k)(i))
                Next
            Next
            TRansACC.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' The corner (0 to 2) of face f that is not a corner of face g while its other two are; -1 when the
    ''' faces share no edge (or are one face).
    ''' </summary>
    Private Shared Function kut_izvan(ByVal f As Face, ByVal g As Face) As Integer
        Dim kut As Integer = -1
        Dim izvan As Integer = 0
        For i As Short = 0 To 2
            Dim na_drugoj As Boolean = False
            For j As Short = 0 To 2
                If f.GetVertexAt(i).Equals(g.GetVertexAt(j)) Then na_drugoj = True
            Next
            If Not na_drugoj Then
                kut = i
                izvan = izvan + 1
            End If
        Next
        If izvan <> 1 Then Return -1
        Return kut
    End Function
End Class
