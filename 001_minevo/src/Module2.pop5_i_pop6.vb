' Two interactive BricsCAD commands write elevation labels on profile drawings, using a picked
' marker block that carries extended data (xdata). Each command first asks for a block reference
' and makes sure the registered application "ElneVo_POP_POINTER" exists. It then reads that
' block's xdata by position: item 4 must equal "POINTER", and item 5 gives a base level that is
' added to the block-relative height. pop5_sub keeps asking for a profile point and a placement
' point and writes one rotated text per pair, each in its own transaction, until a prompt is
' cancelled. pop6_sub also accepts xdata stored under the block's layer name plus "_N", and it
' draws a single "KN = " label with a leader line and an underline.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.GraphicsInterface
Imports System.Management
Imports System.Runtime.InteropServices
Imports Teigha.Runtime

Partial Module Module2
    ''' <summary>
    ''' The values below are defaults that stay in force when the xdata has fewer items.
    ''' freimversion is not a version here: it holds the base level that is added to every
    ''' elevation, with "3" as its default.
    ''' </summary>
    Sub pop5_sub()
        Dim freimversion As String = "3"
        Dim app_name As String = ""
        Dim app_measure_from_ As Double = 1
        Dim app_horoffset As Double = 0.1
        Dim app_name_ As String = "1"
        Dim app_labels_color As String = "0"
        Dim labels_color As Integer = 8
        Dim ptmeta As Point3d
        Dim oDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim oDB As Database = oDoc.Database
        ' This loop runs again only when the picked block has no xdata for the application. Every
        ' other outcome leaves it, either through Exit Do after a commit or by ending the command.
        Do
            Dim optEnt As New PromptEntityOptions(vbLf & "Oznacite pokazivac poprecnog profila :")
            Dim ed As Bricscad.EditorInput.Editor = oDoc.Editor
            optEnt.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
            ' Passing True allows only exact BlockReference objects, not classes derived from it.
            optEnt.AddAllowedClass(GetType(BlockReference), True)

            ' resEnt is typed as Object, so status and objectid are resolved late, at run time.
            Dim resEnt As Object = ed.GetEntity(optEnt)
            Dim status_odabira As Object = resEnt.status
            Select Case status_odabira
                Case PromptStatus.OK
                    Using trans As Transaction = oDB.TransactionManager.StartTransaction
                        Dim oBt As BlockTable = trans.GetObject(oDB.BlockTableId, OpenMode.ForRead)
                        Dim oBtr As BlockTableRecord = trans.GetObject(oBt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        Dim oEnt As Entity = resEnt.objectid.getobject(OpenMode.ForWrite)
                        If TypeOf oEnt Is BlockReference Then
                            Dim oBlockRef As BlockReference = oEnt
                            ' The insertion point is copied out here. Point3d is a structure, so
                            ' the copy stays usable after this transaction ends, and the elevation
                            ' loop below measures from its Y.
                            ptmeta = oBlockRef.Position
                            'CREATE REG APP
                            Dim acRegAppTbl As RegAppTable
                            acRegAppTbl = trans.GetObject(oDB.RegAppTableId, OpenMode.ForRead)
                            ' The name is registered inside this transaction, so it is kept only
                            ' if the commit further down runs. The Exit Sub path leaves the Using
                            ' block without a commit, and disposing an uncommitted transaction
                            ' discards the new record.
                            If acRegAppTbl.Has("ElneVo_POP_POINTER") = False Then
                                ' Keeping RegAppTable for write
                                acRegAppTbl.UpgradeOpen()
                                Dim oRegAppTblRec As New RegAppTableRecord
                                oRegAppTblRec.Name = "ElneVo_POP_POINTER"
                                ' Adding RegAppTableRecord
                                acRegAppTbl.Add(oRegAppTblRec)
                                trans.AddNewlyCreatedDBObject(oRegAppTblRec, True)
                            End If
                            'READ DATA FROM REG APP
                            Dim kota As Integer = 0
                            Dim resBuf As ResultBuffer = oEnt.GetXDataForApplication("ElneVo_POP_POINTER")
                            ' A block without this xdata is rejected quietly. The transaction is
                            ' disposed and Continue Do prompts for another selection.
                            If resBuf Is Nothing Then
                                acRegAppTbl.Dispose()
                                trans.Dispose()
                                Continue Do
                            Else

                                Dim app_measure_from As String = ""
                                ' Items are matched by position alone, and item 0 is never read.
                                ' Missing trailing items keep their defaults. Items 2 and 3 go
                                ' through CDbl, which throws if the text is not numeric.
                                For Each item As TypedValue In resBuf
                                    If kota = 1 Then app_name_ = item.Value.ToString()
                                    If kota = 2 Then app_measure_from_ = CDbl(item.Value.ToString())
                                    If kota = 3 Then app_horoffset = CDbl(item.Value.ToString())
                                    If kota = 4 Then app_measure_from = item.Value.ToString()
                                    If kota = 5 Then freimversion = item.Value.ToString()
                                    If kota = 6 Then app_labels_color = item.Value.ToString()
                                    kota += 1
                                Next
                                ' An empty string or "0" falls back to colour 8, and any other
                                ' text is converted with CInt. For example, "3" gives 3.
                                If app_labels_color = "" Or app_labels_color = "0" Then
                                    labels_color = 8
                                Else
                                    labels_color = CInt(app_labels_color)
                                End If
                                ' Only the exact text "POINTER" lets the command go on. Any other
                                ' value ends the command with nothing committed.
                                If app_measure_from = "POINTER" Then
                                Else
                                    Exit Sub
                                End If
                            End If
                        End If
                        ' The commit keeps any registered application record added above.
                        trans.Commit()
                        trans.Dispose()
                    End Using
                Case PromptStatus.Cancel
                    Exit Sub
                Case PromptStatus.Error
                    Exit Sub
                Case Else
                    Exit Sub
            End Select
            Exit Do
        Loop

        ' repeat is never changed, so this loop ends only through the Exit Sub taken when a point
        ' prompt returns something other than OK.
        Dim repeat As Integer = 1
        Do While repeat >= 0
            ' Each label gets its own transaction, so labels that were already committed remain
            ' when a later prompt is cancelled.
            Using trans As Transaction = oDB.TransactionManager.StartTransaction
                Dim oBt As BlockTable = trans.GetObject(oDB.BlockTableId, OpenMode.ForRead)
                Dim oBtr As BlockTableRecord = trans.GetObject(oBt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim optPoint As New PromptPointOptions("")
                optPoint.Message = vbLf & "Oznacite kotu terena ili nivelete na poprecnom profilu (ili pritisnite ESC za izlaz): "
                optPoint.UseBasePoint = False
                Dim resPoint As PromptPointResult
                resPoint = oDoc.Editor.GetPoint(optPoint)
                Dim ptpoint As Point3d = resPoint.Value
                ' Z is flattened to 0, so only the X and Y of the pick count.
                Dim pttmeta As Point3d = New Point3d(ptpoint.x, ptpoint.y, 0)
                If resPoint.Status <> PromptStatus.OK Then
                    trans.Dispose()
                    Exit Sub
                End If
                ' Elevation is the height above the marker plus the base level in item 5, which
                ' CDbl reads as a number. Marker Y 100, pick Y 112.347 and base "3" give
                ' 12.347 + 3 = 15.347.
                Dim kotavrh As Double = pttmeta.y - ptmeta.y + CDbl(freimversion)
                ' The second pick only positions the text. It has no effect on the elevation
                ' value.
                optPoint.Message = vbLf & "Oznacite tocku ubacaja vrijednosti (ili pritisnite ESC za izlaz): "
                optPoint.UseBasePoint = False
                resPoint = oDoc.Editor.GetPoint(optPoint)
                Dim ptmeta_tekst As Point3d = resPoint.Value
                Dim pttmeta_tekst As Point3d = New Point3d(ptmeta_tekst.x, ptmeta_tekst.y, 0)
                If resPoint.Status <> PromptStatus.OK Then
                    trans.Dispose()
                    Exit Sub
                End If
                ' The value is rounded before formatting. For example, 15.3466 becomes 15.35.
                kotavrh = Math.Round(kotavrh, 2)
                Dim odbText As New DBText
                'text
                odbText.SetDatabaseDefaults(oDB)
                odbText.VerticalMode = TextVerticalMode.TextBottom
                odbText.HorizontalMode = TextHorizontalMode.TextMid
                ' The text is anchored bottom-middle, 0.2 units left of the pick. A pick at (50,
                ' 20) gives the alignment point (49.8, 20).
                odbText.AlignmentPoint = New Point3d(pttmeta_tekst.X - 0.2, pttmeta_tekst.Y, 0)
                odbText.Rotation = kut90
                odbText.Height = 0.2
                odbText.WidthFactor = 0.8
                ' The "0.00" format always shows two decimals, so 7 is written as "7.00".
                odbText.TextString = Format(kotavrh, "0.00")
                odbText.ColorIndex = 7
                oBtr.AppendEntity(odbText)
                trans.AddNewlyCreatedDBObject(odbText, True)
                trans.Commit()
                trans.Dispose()
            End Using
        Loop
    End Sub
    ''' <summary>
    ''' This command uses the same defaults and the same xdata layout as pop5_sub. It places only
    ''' one label per run and measures from the block's position directly.
    ''' </summary>
    Sub pop6_sub()
        Dim freimversion As String = "3"
        Dim app_name As String = ""
        Dim app_measure_from_ As Double = 1
        Dim app_horoffset As Double = 0.1
        Dim app_name_ As String = "1"
        Dim app_labels_color As String = "0"
        Dim labels_color As Integer = 8
        Dim oDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim oDB As Database = oDoc.Database
        Do
            Dim optEnt As New PromptEntityOptions(vbLf & "Oznacite pokazivac uzduznog ili poprecnog profila :")
            Dim ed As Bricscad.EditorInput.Editor = oDoc.Editor
            optEnt.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
            optEnt.AddAllowedClass(GetType(BlockReference), True)
            Dim resEnt As Object = ed.GetEntity(optEnt)
            Dim status_odabira As Object = resEnt.status
            Select Case status_odabira
                Case PromptStatus.OK
                    Using trans As Transaction = oDB.TransactionManager.StartTransaction
                        Dim oBt As BlockTable = trans.GetObject(oDB.BlockTableId, OpenMode.ForRead)
                        Dim oBtr As BlockTableRecord = trans.GetObject(oBt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        Dim oEnt As Entity = resEnt.objectid.getobject(OpenMode.ForWrite)
                        If TypeOf oEnt Is BlockReference Then
                            Dim oBlockRef As BlockReference = oEnt
                            'CREATE REG APP
                            Dim acRegAppTbl As RegAppTable
                            acRegAppTbl = trans.GetObject(oDB.RegAppTableId, OpenMode.ForRead)
                            If acRegAppTbl.Has("ElneVo_POP_POINTER") = False Then
                                ' Keeping RegAppTable for write
                                acRegAppTbl.UpgradeOpen()
                                Dim oRegAppTblRec As New RegAppTableRecord
                                oRegAppTblRec.Name = "ElneVo_POP_POINTER"
                                ' Adding RegAppTableRecord
                                acRegAppTbl.Add(oRegAppTblRec)
                                trans.AddNewlyCreatedDBObject(oRegAppTblRec, True)
                            End If
                            ' A second application name is built from the block's layer. A block
                            ' on layer "PROFIL" leads to "PROFIL_N" being registered if it is
                            ' missing.
                            Dim acRegAppTbl2 As RegAppTable
                            acRegAppTbl2 = trans.GetObject(oDB.RegAppTableId, OpenMode.ForRead)
                            If acRegAppTbl2.Has(oBlockRef.Layer & "_N") = False Then
                                ' Keeping RegAppTable for write
                                acRegAppTbl2.UpgradeOpen()
                                Dim oRegAppTblRec As New RegAppTableRecord
                                oRegAppTblRec.Name = oBlockRef.Layer & "_N"
                                ' Adding RegAppTableRecord
                                acRegAppTbl.Add(oRegAppTblRec)
                                trans.AddNewlyCreatedDBObject(oRegAppTblRec, True)
                            End If
                            'READ DATA FROM REG APP
                            Dim kota As Integer = 0
                            ' The lookup tries "ElneVo_POP_POINTER" first and the layer-based name
                            ' second. The selection is rejected and asked for again only when both
                            ' are absent.
                            Dim resBuf As ResultBuffer = oEnt.GetXDataForApplication("ElneVo_POP_POINTER")
                            If resBuf Is Nothing Then
                                resBuf = oEnt.GetXDataForApplication(oBlockRef.Layer & "_N")
                                If resBuf Is Nothing Then
                                    acRegAppTbl.Dispose()
                                    acRegAppTbl2.Dispose()
                                    trans.Dispose()
                                    Continue Do
                                End If
                            End If
                            Dim app_measure_from As String = ""
                            For Each item As TypedValue In resBuf
                                If kota = 1 Then app_name_ = item.Value.ToString()
                                If kota = 2 Then app_measure_from_ = CDbl(item.Value.ToString())
                                If kota = 3 Then app_horoffset = CDbl(item.Value.ToString())
                                If kota = 4 Then app_measure_from = item.Value.ToString()
                                If kota = 5 Then freimversion = item.Value.ToString()
                                If kota = 6 Then app_labels_color = item.Value.ToString()
                                kota += 1
                            Next
                            If app_labels_color = "" Or app_labels_color = "0" Then
                                labels_color = 8
                            Else
                                labels_color = CInt(app_labels_color)
                            End If
                            'CHECK IF THE OBJECT HAS ElneVo_POP_POINTER DATA
                            If app_measure_from = "POINTER" Then
                                Dim optPoint As New PromptPointOptions("")
                                optPoint.Message = vbLf & "Oznacite nivelete na profilu (ili pritisnite ESC za izlaz): "
                                optPoint.UseBasePoint = False
                                Dim resPoint As PromptPointResult
                                resPoint = oDoc.Editor.GetPoint(optPoint)
                                Dim ptmeta As Point3d = resPoint.Value
                                Dim pttmeta As Point3d = New Point3d(ptmeta.x, ptmeta.y, 0)
                                If resPoint.Status <> PromptStatus.OK Then
                                    trans.Dispose()
                                    Exit Sub
                                End If
                                ' This is the same elevation formula as pop5_sub, using the live
                                ' block's Y. With a block Y of 100, a pick Y of 112.347 and base
                                ' "3", the result is 15.347.
                                Dim kotavrh As Double = pttmeta.y - oBlockRef.Position.y + CDbl(freimversion)
                                optPoint.Message = vbLf & "Oznacite tocku ubacaja kote (ili pritisnite ESC za izlaz): "

                                ' Setting the first pick as the base point makes the editor show a
                                ' rubber-band line from it while the placement point is chosen.
                                optPoint.UseBasePoint = True
                                optPoint.BasePoint = pttmeta
                                resPoint = oDoc.Editor.GetPoint(optPoint)
                                Dim ptmeta_tekst As Point3d = resPoint.Value
                                Dim pttmeta_tekst As Point3d = New Point3d(ptmeta_tekst.x, ptmeta_tekst.y, 0)
                                If resPoint.Status <> PromptStatus.OK Then
                                    trans.Dispose()
                                    Exit Sub
                                End If
                                kotavrh = Math.Round(kotavrh, 2)
                                Dim odbText As New DBText
                                'text
                                odbText.SetDatabaseDefaults(oDB)
                                odbText.VerticalMode = TextVerticalMode.TextBottom
                                ' Bottom-left alignment makes the text start at the placement
                                ' point and run rightward over the underline drawn below.
                                odbText.HorizontalMode = TextHorizontalMode.TextLeft
                                odbText.AlignmentPoint = New Point3d(pttmeta_tekst.X, pttmeta_tekst.Y, 0)
                                odbText.Rotation = kut0
                                odbText.Height = 0.15
                                odbText.WidthFactor = 0.8
                                odbText.TextString = "KN = " & Format(kotavrh, "0.00")
                                odbText.ColorIndex = 7
                                oBtr.AppendEntity(odbText)
                                trans.AddNewlyCreatedDBObject(odbText, True)
                                ' The leader runs from the picked profile point to the text's
                                ' placement point. Both points have Z set to 0.
                                Dim oline As New Line
                                oline = New Line(pttmeta, pttmeta_tekst)
                                oline.SetDatabaseDefaults(oDB)
                                oline.ColorIndex = 7
                                oBtr.AppendEntity(oline)
                                trans.AddNewlyCreatedDBObject(oline, True)
                                Dim oline2 As New Line
                                ' The underline is one drawing unit long and extends to the right.
                                ' A placement point of (20, 5) gives a line ending at (21, 5).
                                oline2 = New Line(pttmeta_tekst, New Point3d(pttmeta_tekst.X + 1, pttmeta_tekst.Y, 0))
                                oline2.SetDatabaseDefaults(oDB)
                                oline2.ColorIndex = 7
                                oBtr.AppendEntity(oline2)
                                trans.AddNewlyCreatedDBObject(oline2, True)
                            End If
                        End If
                        ' The label, leader and underline are committed together, so a failure
                        ' before this point leaves none of them in the drawing.
                        trans.Commit()
                        trans.Dispose()
                    End Using
                Case PromptStatus.Cancel
                    Exit Sub
                Case PromptStatus.Error
                    Exit Sub
                Case Else
                    Exit Sub
            End Select
            ' The command ends after one label, so the user has to run it again for the next
            ' elevation.
            Exit Do
        Loop
    End Sub
End Module
