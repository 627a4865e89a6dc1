' Builds triangulated terrain surfaces from picked drawing objects. One routine reads text labels,
' taking X and Y from the insertion point and the elevation from the string. The other reads block
' references and takes all three coordinates from the insertion point. Both run the same pipeline:
' a filtered selection, removal of repeated X/Y positions, incremental Bowyer-Watson triangulation
' inside a large enclosing triangle, removal of triangles touching that triangle, and a polyface
' mesh exploded into separate faces on the chosen layer. Stages share data only through parallel
' arrays: the first n_vel point slots hold the kept points and the next three hold the enclosing
' vertices.
Option Explicit On
Imports Bricscad.EditorInput
Imports Bricscad.Internal
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.geometry
Imports Newtonsoft.Json

Partial Public Class Class_tri
    ''' <summary>
    ''' Builds a terrain surface on layer lejer (CP_UREDENI_TEREN unless given) from selected text labels. Each label's
    ''' insertion point gives X and Y, and its text is parsed as the elevation Z. Points are
    ''' triangulated incrementally with circumcircle tests inside a surrounding triangle, then
    ''' written out as 3D faces.
    ''' </summary>
    Public Shared Sub ESSTriangulate_uredeni_teren_tekst(Optional ByVal lejer As String = "CP_UREDENI_TEREN", Optional ByVal boja As Short = 2)
        Dim dokument As Document = Application.DocumentManager.MdiActiveDocument
        Dim baza As Database = dokument.Database
        Dim edita As Editor = dokument.Editor

        'dimenzionising arrays
        Dim FltempX(), FltempY(), VeloX(), VeloY(), VeloZ(), R_kvadrat() As Double
        ' X_vel and Y_vel first hold the centre of the points' bounding box, and later the
        ' coordinates of the point being inserted.
        Dim X_vel, Y_vel As Double
        ' Triangle store: entry t has vertex indices PomTokaPoc(t), PomTokaSled(t) and
        ' FlCentarx(t), circumcentre VeloX(t), VeloY(t) and squared circumradius R_kvadrat(t);
        ' n_O_grede counts the live entries.
        Dim PomTokaPoc(), PomTokaSled(), FlCentarx() As Integer
        ' Edge buffer for one insertion: edge e runs from possible_O_greda_SLE(e) to
        ' possible_O_greda(e), n_O_greda counts the edges, and -1 in either slot marks a cancelled
        ' edge.
        Dim possible_O_greda(), possible_O_greda_SLE() As Integer
        Dim i, i_O, n_O_greda, n_O_grede, k, n_vel As Integer

        Dim AccCadIDs() As ObjectId
        Dim optext As New PromptSelectionOptions
        Dim SSmain As PromptSelectionResult
        Dim SSvars As SelectionSet
        Dim c As Boolean
        Dim uskiTrokut_greska As Integer
        Dim ignooreTacki_greska As Integer
        ' pOmaxY and pOmaxX end up as the minimum and maximum X, and pOminY and pOminX as the
        ' minimum and maximum Y. pT1X and pT1Y are used first as the extents and later as offsets
        ' from a circumcentre.
        Dim pOmaxY, pOminY, pOmaxX, pOminX, pT1X, pT1Y As Double
        Dim text_broj As Double
        Dim p_slovaK As String

        Dim filterType(0) As TypedValue
        ' DXF group code 0 filters by entity type, so only single-line text entities can be
        ' picked.
        filterType.SetValue(New TypedValue(0, "Text,"), 0)
        Dim filter As New SelectionFilter(filterType)
        optext.MessageForAdding = "Oznaci tekst kota:"
        optext.AllowDuplicates = False
        SSmain = edita.GetSelection(optext, filter)
        If SSmain.Status = PromptStatus.OK Then
            SSvars = SSmain.Value
            n_vel = SSvars.Count
            ' Fewer than three picks cannot form a triangle, so the command stops before any
            ' arrays are allocated.
            If n_vel < 3 Then
                edita.WriteMessage("Minimalno tri tocke moraju biti oznacene!")
                Exit Sub
            End If
            ' The cap keeps every index within the fixed arrays below: 32767 points plus three
            ' enclosing vertices need indices up to 32769.
            If n_vel > 32767 Then
                edita.WriteMessage("Oznacili ste previse tocaka!")
                Exit Sub
            End If
            uskiTrokut_greska = 0
            ignooreTacki_greska = 0
            ' Point arrays get 32770 slots (upper bound 32769), exactly the point limit plus the
            ' three enclosing vertices. Triangle and edge arrays get 65535 slots each.
            ReDim FltempX(32769)
            ReDim FltempY(32769)
            ReDim VeloZ(32769)
            ReDim PomTokaPoc(65534)
            ReDim PomTokaSled(65534)
            ReDim FlCentarx(65534)
            ReDim VeloX(65534)
            ReDim VeloY(65534)
            ReDim R_kvadrat(65534)

            ReDim possible_O_greda_SLE(65534)
            ReDim possible_O_greda(65534)
            AccCadIDs = SSvars.GetObjectIds
            Dim oTR As Transaction = baza.TransactionManager.StartTransaction()
            Using oTR
                i = 0
                ' Keys are exact X/Y pairs, so a label at the same position as an earlier one is
                ' counted and skipped, and the first label's elevation is kept.
                Dim vidjene As New HashSet(Of Tuple(Of Double, Double))
                For k = 0 To n_vel - 1
                    Dim openText As DBText = oTR.GetObject(AccCadIDs(k), OpenMode.ForWrite, False)
                    FltempX(i) = openText.Position.X
                    FltempY(i) = openText.Position.Y
                    VeloZ(i) = 0
                    ' Formatting 0.6 in the current culture gives either 0,6 or 0.6, so its second
                    ' character shows the decimal separator. The label text then has the other
                    ' separator swapped in so it parses in that culture. If neither separator
                    ' matches, the string stays 0.
                    text_broj = 0.6
                    p_slovaK = "0"
                    If Mid(text_broj.ToString, 2, 1) = "," Then
                        p_slovaK = openText.TextString.Replace(".", ",")
                    End If
                    If Mid(text_broj.ToString, 2, 1) = "." Then
                        p_slovaK = openText.TextString.Replace(",", ".")
                    End If
                    VeloZ(i) = Module1.poravnaj_slovo_u_broj(p_slovaK)
                    ' For a duplicate, i does not advance, so the next label overwrites this slot
                    ' and kept points stay packed in indices 0 to i-1.
                    If vidjene.Add(Tuple.Create(FltempX(i), FltempY(i))) Then
                        i = i + 1
                    Else
                        ignooreTacki_greska = ignooreTacki_greska + 1
                    End If
                Next
                oTR.Commit()
            End Using
            ' From here on, n_vel is the number of distinct points and also the index of the first
            ' enclosing vertex.
            n_vel = i
            ' A flag value of 1 in Module1.ispitaj_broj gives one warning for the whole selection,
            ' and resetting it to 0 keeps it from carrying into the next run.
            If Module1.ispitaj_broj = 1 Then
                MsgBox("Pojedini označeni tekst je neispravan! Kota postavljena u vrijednost 0!",, "ElneVo - Upozorenje")
                Module1.ispitaj_broj = 0
            End If
            'circumscribing triangle and going clockwise
            If (ignooreTacki_greska > 0) Then
                edita.WriteMessage("Ignorirane su tocke s istim koordinatama.", ignooreTacki_greska)
            End If
            ' Minimum and maximum both start from the first kept point, so the loop only needs
            ' strict comparisons.
            pOmaxY = FltempX(0)
            pOmaxX = pOmaxY
            pOminY = FltempY(0)
            pOminX = pOminY
            For k = 0 To n_vel - 1
                If FltempX(k) < pOmaxY Then
                    pOmaxY = FltempX(k)
                End If
                If FltempX(k) > pOmaxX Then
                    pOmaxX = FltempX(k)
                End If
                If FltempY(k) < pOminY Then
                    pOminY = FltempY(k)
                End If
                If FltempY(k) > pOminX Then
                    pOminX = FltempY(k)
                End If
            Next k
            ' Example: points spanning X 0..10 and Y 0..20 give extents 10 and 20 and centre (5,
            ' 10). The enclosing vertices are then (-2795, -1590), (2805, -1590) and (5, 3110),
            ' far outside every point.
            pT1X = pOmaxX - pOmaxY
            pT1Y = pOminX - pOminY
            X_vel = (pOmaxY + pOmaxX) / 2
            Y_vel = (pOminY + pOminX) / 2
            k = n_vel
            ' The fixed offsets of 100 and the +1 keep the enclosing triangle from collapsing even
            ' when the points' extent is zero.
            FltempX(k) = X_vel - 90 * (pT1X + pT1Y) - 100
            FltempY(k) = Y_vel - 50 * (pT1X + pT1Y) - 100
            VeloZ(k) = 0
            PomTokaPoc(0) = k
            k = k + 1
            FltempX(k) = X_vel + 90 * (pT1X + pT1Y) + 100
            FltempY(k) = Y_vel - 50 * (pT1X + pT1Y) - 100
            VeloZ(k) = 0
            PomTokaSled(0) = k
            k = k + 1
            FltempX(k) = X_vel
            FltempY(k) = Y_vel + 100 * (pT1X + pT1Y + 1)
            VeloZ(k) = 0
            FlCentarx(0) = k
            ' The enclosing triangle is the only live triangle at the start, and its circumcircle
            ' must exist before the first point is tested against it.
            n_O_grede = 1
            ' circum receives the three corners and fills the circumcentre and squared-radius
            ' slots that the in-circle test later reads.
            circum(FltempX(PomTokaPoc(0)), FltempY(PomTokaPoc(0)), FltempX(PomTokaSled(0)), FltempY(PomTokaSled(0)), FltempX(FlCentarx(0)), FltempY(FlCentarx(0)), VeloX(0), VeloY(0), R_kvadrat(0))
            ' Each inserted point removes every triangle whose circumcircle contains it, and the
            ' hole left behind is refilled with triangles fanning out from that point.
            For i = 0 To n_vel - 1
                n_O_greda = 0
                X_vel = FltempX(i)
                Y_vel = FltempY(i)
                i_O = 0
                While i_O < n_O_grede
                    pT1X = VeloX(i_O) - X_vel
                    pT1Y = VeloY(i_O) - Y_vel
                    ' The strict comparison means a point lying exactly on a circumcircle leaves
                    ' that triangle in place.
                    If pT1X * pT1X + pT1Y * pT1Y < R_kvadrat(i_O) Then
                        ' The three edges go into the buffer in the triangle's own winding order
                        ' (first to second, second to third, third to first); the cancellation
                        ' step below depends on this.
                        possible_O_greda_SLE(n_O_greda) = PomTokaPoc(i_O)
                        possible_O_greda(n_O_greda) = PomTokaSled(i_O)
                        n_O_greda = n_O_greda + 1
                        possible_O_greda_SLE(n_O_greda) = PomTokaSled(i_O)
                        possible_O_greda(n_O_greda) = FlCentarx(i_O)
                        n_O_greda = n_O_greda + 1
                        possible_O_greda_SLE(n_O_greda) = FlCentarx(i_O)
                        possible_O_greda(n_O_greda) = PomTokaPoc(i_O)
                        n_O_greda = n_O_greda + 1
                        ' The triangle is removed by moving the last live entry into its slot. i_O
                        ' is stepped back so the moved entry is also tested before the loop
                        ' advances.
                        n_O_grede = n_O_grede - 1
                        PomTokaPoc(i_O) = PomTokaPoc(n_O_grede)
                        PomTokaSled(i_O) = PomTokaSled(n_O_grede)
                        FlCentarx(i_O) = FlCentarx(n_O_grede)
                        VeloX(i_O) = VeloX(n_O_grede)
                        VeloY(i_O) = VeloY(n_O_grede)
                        R_kvadrat(i_O) = R_kvadrat(n_O_grede)
                        i_O = i_O - 1
                    End If
                    i_O = i_O + 1
                End While
                ' An edge shared by two removed triangles was stored once in each direction, so
                ' each pair (a,b) and (b,a) cancels and only the hole's boundary remains. Example:
                ' removed triangles 0-1-4 and 1-0-5 give 0→1 and 1→0, which cancel, leaving 1→4,
                ' 4→0, 0→5 and 5→1.
                For i_O = 0 To n_O_greda - 2
                    For k = (i_O + 1) To n_O_greda - 1
                        If possible_O_greda_SLE(i_O) = possible_O_greda(k) And possible_O_greda(i_O) = possible_O_greda_SLE(k) Then 'Izbaci visestruku zajednicku gredu
                            possible_O_greda_SLE(i_O) = -1
                            possible_O_greda(i_O) = -1
                            possible_O_greda_SLE(k) = -1
                            possible_O_greda(k) = -1
                        End If
                    Next
                Next
                ' Each surviving boundary edge becomes a new triangle with point i as its third
                ' vertex. It is appended after the live entries, so later points are tested
                ' against it.
                For i_O = 0 To n_O_greda - 1
                    If possible_O_greda_SLE(i_O) >= 0 And possible_O_greda(i_O) >= 0 Then
                        PomTokaPoc(n_O_grede) = possible_O_greda_SLE(i_O)
                        PomTokaSled(n_O_grede) = possible_O_greda(i_O)
                        FlCentarx(n_O_grede) = i
                        ' A zero return from circum is counted as a narrow triangle and reported
                        ' after drawing, but the triangle is still kept.
                        c = 0 <> circum(FltempX(PomTokaPoc(n_O_grede)), FltempY(PomTokaPoc(n_O_grede)), FltempX(PomTokaSled(n_O_grede)), FltempY(PomTokaSled(n_O_grede)), FltempX(FlCentarx(n_O_grede)), FltempY(FlCentarx(n_O_grede)), VeloX(n_O_grede), VeloY(n_O_grede), R_kvadrat(n_O_grede))
                        If Not c Then uskiTrokut_greska += 1
                        n_O_grede = n_O_grede + 1
                    End If
                Next
            Next
            ' After all insertions, any triangle with a corner at index n_vel or above touches the
            ' enclosing triangle and is dropped with the same swap-with-last removal.
            i_O = 0
            While i_O < n_O_grede
                If PomTokaPoc(i_O) >= n_vel Or PomTokaSled(i_O) >= n_vel Or FlCentarx(i_O) >= n_vel Then
                    n_O_grede = n_O_grede - 1
                    PomTokaPoc(i_O) = PomTokaPoc(n_O_grede)
                    PomTokaSled(i_O) = PomTokaSled(n_O_grede)
                    FlCentarx(i_O) = FlCentarx(n_O_grede)
                    VeloX(i_O) = VeloX(n_O_grede)
                    VeloY(i_O) = VeloY(n_O_grede)
                    R_kvadrat(i_O) = R_kvadrat(n_O_grede)
                    i_O = i_O - 1
                End If
                i_O = i_O + 1
            End While
            Dim TRansACC As Transaction = baza.TransactionManager.StartTransaction()
            Using TRansACC
                Dim acBlkTbl As BlockTable
                acBlkTbl = TRansACC.GetObject(baza.BlockTableId, OpenMode.ForRead, False)
                Dim acBlkTblRec As BlockTableRecord
                ' Model space is opened for write because both the mesh and the exploded faces are
                ' appended to it.
                acBlkTblRec = TRansACC.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)
                ' Both helpers receive lejer before the mesh and faces are assigned that layer.
                kreiraj_lejer_sa_zadanom_bojom(lejer, boja)
                Module1.provjera_SP_lejera(lejer)
                'create the mesh
                Dim acPolyFaceMesh As New PolyFaceMesh()
                'define the properties of the polyface mesh
                acPolyFaceMesh.SetDatabaseDefaults(baza)
                acPolyFaceMesh.Layer = lejer
                'add the new object to Model space and the transaction
                acBlkTblRec.AppendEntity(acPolyFaceMesh)
                TRansACC.AddNewlyCreatedDBObject(acPolyFaceMesh, True)
                '# Create the Vertices and Face Records of the polyface mesh.
                For k = 0 To n_vel - 1 'Each vertex has a location point.
                    ' Only indices 0 to n_vel-1 become vertices. The enclosing vertices are left
                    ' out, which works because the previous step removed every triangle that
                    ' references them.
                    Dim acPt3d As New Point3d(FltempX(k), FltempY(k), VeloZ(k))
                    Dim acPFMVer As New PolyFaceMeshVertex(acPt3d)
                    acPolyFaceMesh.AppendVertex(acPFMVer)
                    TRansACC.AddNewlyCreatedDBObject(acPFMVer, True)
                Next
                For k = 0 To n_O_grede - 1 'Each face record needs to reference the vertex indices
                    ' Polyface mesh vertex numbers are 1-based, hence the +1, and a fourth index
                    ' of 0 gives a face with only three corners.
                    Dim acfacerec As New FaceRecord((PomTokaPoc(k) + 1), (PomTokaSled(k) + 1), (FlCentarx(k) + 1), 0)
                    acfacerec.SetDatabaseDefaults(baza)
                    acfacerec.Layer = lejer
                    acPolyFaceMesh.AppendFaceRecord(acfacerec)
                    TRansACC.AddNewlyCreatedDBObject(acfacerec, True)
                Next
                Dim acDbObjColl As New DBObjectCollection
                ' Exploding produces one separate entity per face record in acDbObjColl. The mesh
                ' is then upgraded to write and erased, so only the individual faces remain in the
                ' drawing.
                acPolyFaceMesh.Explode(acDbObjColl)
                acPolyFaceMesh.UpgradeOpen()
                acPolyFaceMesh.Erase()
                For Each acDbObj As DBObject In acDbObjColl
                    Dim acEntity As Entity
                    acEntity = acDbObj
                    ' SetDatabaseDefaults runs before the layer is set, so it cannot replace the
                    ' explicit layer lejer with the database default.
                    acEntity.SetDatabaseDefaults(baza)
                    acEntity.Layer = lejer
                    acBlkTblRec.AppendEntity(acEntity)
                    TRansACC.AddNewlyCreatedDBObject(acEntity, True)
                Next
                TRansACC.Commit()
            End Using
            ' Warnings come only after the faces are committed, so a narrow triangle never stops
            ' the surface from being drawn.
            If (uskiTrokut_greska > 0) Then
                edita.WriteMessage("Upozorenje - pronadjen uski trokut!" & vbCrLf & "Moguce lose rjesenje!", uskiTrokut_greska)
                Application.UpdateScreen()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Builds a surface on layer lejer (CP_POSTOJECI_TEREN unless given) from selected block references. X, Y and Z all
    ''' come from each block's insertion point, and the triangulation is the same as in the
    ''' text-label routine.
    ''' </summary>
    Public Shared Sub ESSTriangulate_postojeci_teren_blok(Optional ByVal lejer As String = "CP_POSTOJECI_TEREN", Optional ByVal boja As Short = 3)
        Dim dokument As Document = Application.DocumentManager.MdiActiveDocument
        Dim baza As Database = dokument.Database
        Dim edita As Editor = dokument.Editor

        'dimenzionising arrays
        Dim FltempX(), FltempY(), VeloX(), VeloY(), VeloZ(), R_kvadrat() As Double
        Dim X_vel, Y_vel As Double
        ' Same triangle store as the text routine: three vertex-index arrays plus circumcentre and
        ' squared radius per entry, with n_O_grede live entries.
        Dim PomTokaPoc(), PomTokaSled(), FlCentarx() As Integer
        Dim possible_O_greda(), possible_O_greda_SLE() As Integer
        Dim i, i_O, n_O_greda, n_O_grede, k, n_vel As Integer

        Dim AccCadIDs() As ObjectId
        Dim optext As New PromptSelectionOptions
        Dim SSmain As PromptSelectionResult
        Dim SSvars As SelectionSet
        Dim c As Boolean
        Dim uskiTrokut_greska As Integer
        Dim ignooreTacki_greska As Integer
        Dim pOmaxY, pOminY, pOmaxX, pOminX, pT1X, pT1Y As Double
        Dim filterType(0) As TypedValue
        ' Group code 0 set to INSERT limits the selection to block references.
        filterType.SetValue(New TypedValue(0, "INSERT"), 0)
        Dim filter As New SelectionFilter(filterType)
        optext.MessageForAdding = "Oznaci tocke (blokove):"
        optext.AllowDuplicates = False
        SSmain = edita.GetSelection(optext, filter)
        If SSmain.Status = PromptStatus.OK Then
            SSvars = SSmain.Value
            n_vel = SSvars.Count
            If n_vel < 3 Then
                edita.WriteMessage("Minimalno tri tocke moraju biti oznacene!")
                Exit Sub
            End If
            ' Same cap as the text routine, matching the 32770-slot point arrays allocated next.
            If n_vel > 32767 Then
                edita.WriteMessage("Oznacili ste previse tocaka!")
                Exit Sub
            End If
            uskiTrokut_greska = 0
            ignooreTacki_greska = 0
            ReDim FltempX(32769)
            ReDim FltempY(32769)
            ReDim VeloZ(32769)
            ReDim PomTokaPoc(65534)
            ReDim PomTokaSled(65534)
            ReDim FlCentarx(65534)
            ReDim VeloX(65534)
            ReDim VeloY(65534)
            ReDim R_kvadrat(65534)
            ReDim possible_O_greda_SLE(65534)
            ReDim possible_O_greda(65534)
            AccCadIDs = SSvars.GetObjectIds
            Dim oTR As Transaction = baza.TransactionManager.StartTransaction()
            ' ALL entities must be handled from 1 transaction due to retrieval of structure of data
            Using oTR
                i = 0
                ' Duplicates are keyed on X and Y only, so of two blocks at the same plan position
                ' but different heights, only the first block's Z is kept.
                Dim vidjene As New HashSet(Of Tuple(Of Double, Double))
                For k = 0 To n_vel - 1
                    Dim openBlock As BlockReference = oTR.GetObject(AccCadIDs(k), OpenMode.ForWrite, False)
                    FltempX(i) = openBlock.Position.X
                    FltempY(i) = openBlock.Position.Y
                    ' Elevation comes straight from the insertion point's Z, so no text parsing or
                    ' separator handling is needed here.
                    VeloZ(i) = openBlock.Position.Z
                    If vidjene.Add(Tuple.Create(FltempX(i), FltempY(i))) Then
                        i = i + 1
                    Else
                        ignooreTacki_greska = ignooreTacki_greska + 1
                    End If
                Next
                oTR.Commit()
            End Using
            ' n_vel now counts distinct points and is also the index of the first enclosing
            ' vertex.
            n_vel = i
            If (ignooreTacki_greska > 0) Then
                edita.WriteMessage("Ignorirane su tocke s istim koordinatama.", ignooreTacki_greska)
            End If
            ' The X range is collected into pOmaxY/pOmaxX and the Y range into pOminY/pOminX,
            ' exactly as in the text routine.
            pOmaxY = FltempX(0)
            pOmaxX = pOmaxY
            pOminY = FltempY(0)
            pOminX = pOminY
            For k = 0 To n_vel - 1
                If FltempX(k) < pOmaxY Then
                    pOmaxY = FltempX(k)
                End If
                If FltempX(k) > pOmaxX Then
                    pOmaxX = FltempX(k)
                End If
                If FltempY(k) < pOminY Then
                    pOminY = FltempY(k)
                End If
                If FltempY(k) > pOminX Then
                    pOminX = FltempY(k)
                End If
            Next k
            pT1X = pOmaxX - pOmaxY
            pT1Y = pOminX - pOminY
            X_vel = (pOmaxY + pOmaxX) / 2
            Y_vel = (pOminY + pOminX) / 2
            k = n_vel
            ' The enclosing vertices get a Z of 0, but that value never reaches the drawing
            ' because their triangles are removed before output.
            FltempX(k) = X_vel - 90 * (pT1X + pT1Y) - 100
            FltempY(k) = Y_vel - 50 * (pT1X + pT1Y) - 100
            VeloZ(k) = 0
            PomTokaPoc(0) = k
            k = k + 1
            FltempX(k) = X_vel + 90 * (pT1X + pT1Y) + 100
            FltempY(k) = Y_vel - 50 * (pT1X + pT1Y) - 100
            VeloZ(k) = 0
            PomTokaSled(0) = k
            k = k + 1
            FltempX(k) = X_vel
            FltempY(k) = Y_vel + 100 * (pT1X + pT1Y + 1)
            VeloZ(k) = 0
            FlCentarx(0) = k
            n_O_grede = 1
            ' The enclosing triangle's circumcircle is computed first, because the first inserted
            ' point is tested against it.
            circum(FltempX(PomTokaPoc(0)), FltempY(PomTokaPoc(0)), FltempX(PomTokaSled(0)), FltempY(PomTokaSled(0)), FltempX(FlCentarx(0)), FltempY(FlCentarx(0)), VeloX(0), VeloY(0), R_kvadrat(0))
            ' This insertion loop matches the text routine: drop triangles whose circumcircle
            ' holds the point, cancel shared edges, then fan new triangles from the point.
            For i = 0 To n_vel - 1
                n_O_greda = 0
                X_vel = FltempX(i)
                Y_vel = FltempY(i)
                i_O = 0
                While i_O < n_O_grede
                    pT1X = VeloX(i_O) - X_vel
                    pT1Y = VeloY(i_O) - Y_vel
                    If pT1X * pT1X + pT1Y * pT1Y < R_kvadrat(i_O) Then
                        possible_O_greda_SLE(n_O_greda) = PomTokaPoc(i_O)
                        possible_O_greda(n_O_greda) = PomTokaSled(i_O)
                        n_O_greda = n_O_greda + 1
                        possible_O_greda_SLE(n_O_greda) = PomTokaSled(i_O)
                        possible_O_greda(n_O_greda) = FlCentarx(i_O)
                        n_O_greda = n_O_greda + 1
                        possible_O_greda_SLE(n_O_greda) = FlCentarx(i_O)
                        possible_O_greda(n_O_greda) = PomTokaPoc(i_O)
                        n_O_greda = n_O_greda + 1
                        n_O_grede = n_O_grede - 1
                        PomTokaPoc(i_O) = PomTokaPoc(n_O_grede)
                        PomTokaSled(i_O) = PomTokaSled(n_O_grede)
                        FlCentarx(i_O) = FlCentarx(n_O_grede)
                        VeloX(i_O) = VeloX(n_O_grede)
                        VeloY(i_O) = VeloY(n_O_grede)
                        R_kvadrat(i_O) = R_kvadrat(n_O_grede)
                        ' Stepping back re-tests the entry that was just swapped into slot i_O.
                        i_O = i_O - 1
                    End If
                    i_O = i_O + 1
                End While
                For i_O = 0 To n_O_greda - 2
                    For k = (i_O + 1) To n_O_greda - 1
                        ' An edge cancels only against its exact reverse; two edges in the same
                        ' direction are never matched.
                        If possible_O_greda_SLE(i_O) = possible_O_greda(k) And possible_O_greda(i_O) = possible_O_greda_SLE(k) Then 'Izbaci visestruku zajednicku gredu
                            possible_O_greda_SLE(i_O) = -1
                            possible_O_greda(i_O) = -1
                            possible_O_greda_SLE(k) = -1
                            possible_O_greda(k) = -1
                        End If
                    Next
                Next
                For i_O = 0 To n_O_greda - 1
                    If possible_O_greda_SLE(i_O) >= 0 And possible_O_greda(i_O) >= 0 Then
                        PomTokaPoc(n_O_grede) = possible_O_greda_SLE(i_O)
                        PomTokaSled(n_O_grede) = possible_O_greda(i_O)
                        ' The new point is always the third vertex, so FlCentarx of every triangle
                        ' created here is a real point index below n_vel.
                        FlCentarx(n_O_grede) = i
                        c = 0 <> circum(FltempX(PomTokaPoc(n_O_grede)), FltempY(PomTokaPoc(n_O_grede)), FltempX(PomTokaSled(n_O_grede)), FltempY(PomTokaSled(n_O_grede)), FltempX(FlCentarx(n_O_grede)), FltempY(FlCentarx(n_O_grede)), VeloX(n_O_grede), VeloY(n_O_grede), R_kvadrat(n_O_grede))
                        If Not c Then uskiTrokut_greska += 1
                        n_O_grede = n_O_grede + 1
                    End If
                Next
            Next
            ' Any triangle still using an enclosing vertex (index n_vel or above) is removed, with
            ' the index stepped back after each swap.
            i_O = 0
            While i_O < n_O_grede
                If PomTokaPoc(i_O) >= n_vel Or PomTokaSled(i_O) >= n_vel Or FlCentarx(i_O) >= n_vel Then
                    n_O_grede = n_O_grede - 1
                    PomTokaPoc(i_O) = PomTokaPoc(n_O_grede)
                    PomTokaSled(i_O) = PomTokaSled(n_O_grede)
                    FlCentarx(i_O) = FlCentarx(n_O_grede)
                    VeloX(i_O) = VeloX(n_O_grede)
                    VeloY(i_O) = VeloY(n_O_grede)
                    R_kvadrat(i_O) = R_kvadrat(n_O_grede)
                    i_O = i_O - 1
                End If
                i_O = i_O + 1
            End While

            Dim TRansACC As Transaction = baza.TransactionManager.StartTransaction()
            Using TRansACC
                Dim acBlkTbl As BlockTable
                acBlkTbl = TRansACC.GetObject(baza.BlockTableId, OpenMode.ForRead, False)
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = TRansACC.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)
                ' Both helpers receive lejer before the mesh and its faces are assigned that
                ' layer.
                kreiraj_lejer_sa_zadanom_bojom(lejer, boja)
                Module1.provjera_SP_lejera(lejer)
                'create the mesh
                Dim acPolyFaceMesh As New PolyFaceMesh()
                'define the properties of the polyface mesh
                acPolyFaceMesh.SetDatabaseDefaults(baza)
                acPolyFaceMesh.Layer = lejer
                'add the new object to Model space and the transaction
                acBlkTblRec.AppendEntity(acPolyFaceMesh)
                TRansACC.AddNewlyCreatedDBObject(acPolyFaceMesh, True)
                '# Create the Vertices and Face Records of the polyface mesh.
                For k = 0 To n_vel - 1 'Each vertex has a location point.
                    ' Vertex k of the mesh is point k of the arrays, so face records can use the
                    ' triangle indices directly.
                    Dim acPt3d As New Point3d(FltempX(k), FltempY(k), VeloZ(k))
                    Dim acPFMVer As New PolyFaceMeshVertex(acPt3d)
                    acPolyFaceMesh.AppendVertex(acPFMVer)
                    TRansACC.AddNewlyCreatedDBObject(acPFMVer, True)
                Next
                For k = 0 To n_O_grede - 1 'Each face record needs to reference the vertex indices
                    ' The +1 converts 0-based array indices into the mesh's 1-based vertex
                    ' numbers; the trailing 0 leaves the fourth corner unused.
                    Dim acfacerec As New FaceRecord((PomTokaPoc(k) + 1), (PomTokaSled(k) + 1), (FlCentarx(k) + 1), 0)
                    acfacerec.SetDatabaseDefaults(baza)
                    acfacerec.Layer = lejer
                    acPolyFaceMesh.AppendFaceRecord(acfacerec)
                    TRansACC.AddNewlyCreatedDBObject(acfacerec, True)
                Next
                Dim acDbObjColl As New DBObjectCollection
                ' After exploding, the temporary mesh is erased, so the drawing keeps only the
                ' separate faces added below.
                acPolyFaceMesh.Explode(acDbObjColl)
                acPolyFaceMesh.UpgradeOpen()
                acPolyFaceMesh.Erase()
                For Each acDbObj As DBObject In acDbObjColl
                    Dim acEntity As Entity
                    acEntity = acDbObj
                    ' Defaults are applied before the layer, so each face ends up on lejer.
                    acEntity.SetDatabaseDefaults(baza)
                    acEntity.Layer = lejer
                    acBlkTblRec.AppendEntity(acEntity)
                    TRansACC.AddNewlyCreatedDBObject(acEntity, True)
                Next
                TRansACC.Commit()
            End Using
            ' The narrow-triangle warning is issued after the commit, so the faces stay in the
            ' drawing whatever the count.
            If (uskiTrokut_greska > 0) Then
                edita.WriteMessage("Upozorenje - pronadjen uski trokut" & vbCrLf & "Moguce lose rjesenje!", uskiTrokut_greska)
                Application.UpdateScreen()
            End If

        End If
    End Sub

End Class
