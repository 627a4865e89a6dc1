' Exports a network drawn in the active BricsCAD drawing to three EPANET input files. The export
' button hides the form and asks the user to select lines and block inserts. It reads their ESScad
' extended data in two passes inside one transaction: block references marked "REVIZIJSKO OKNO"
' become junctions first, then lines marked "CIJEV" whose two ends land on known junctions become
' pipes. Nodes and pipes each live in their own set of lists that share one index. After a file
' name is chosen, three files are created empty and dodaj_upis_u_datoteku appends every section
' line by line, so the files must exist before writing starts.
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices

Public Class For_export1

    ''' <summary>
    ''' Runs the whole export. It selects, reads nodes, reads pipes, computes the demand figures,
    ''' creates three files, then writes each file's sections. Any early Exit Sub leaves the form
    ''' hidden and writes nothing. Early exits happen on a cancelled selection, a selected entity
    ''' without ESScad data, or a cancelled save dialog.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click


        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

        ' From here on any runtime error does not stop the command; the failing statement is
        ' skipped and execution goes on with the next one, so values are checked before the
        ' lists that share an index are appended.
        On Error Resume Next

        ' The form is hidden so the user can pick objects in the drawing. It is closed only at the
        ' very end of a complete export.
        Me.Hide()



        Dim acDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Teigha.DatabaseServices.Database
        acCurDb = acDoc.Database

        Dim i As Integer
        ' p, imena_c_pripadajuci and imena_c, together with duljina_cijevi_epanet and
        ' promjer_cijevi, hold one pipe per index: its ID, start node, end node, length and
        ' diameter. l and id_c hold one node per index: its name, and a flag set to 1 once some
        ' line touches the node.
        Dim p, imena_c, imena_c_pripadajuci As New List(Of String)
        Dim id_c As New List(Of Integer)

        ' cvorovi_x, cvorovi_y, cvorovi_d and potrosaci_c share the node index with l. Every
        ' junction adds exactly one element to each list, so the junction and coordinate loops can
        ' index them together.
        Dim cvorovi_x, cvorovi_y, cvorovi_d, potrosaci_c As New List(Of Double)
        Dim id_l, id_l_p, id_l_z, id_lin, id_p_c, id_p_c_z, id_p_c_x, id_b, id_p_c_b, id_p_c_d, x1, x2, y2, id_p_c_h, id_p_l_b, prec_r As String
        Dim id_p_c_q, id_p_c_n, prec_b, prec_s, prec_c, prec_d, prec_e, prec_a, axx, bxx, dxx, cxx, exx, id_p_c_r As String
        Dim id_p_c_s As String
        Dim duljina_cijevi_epanet As New List(Of Double)
        Dim promjer_cijevi As New List(Of String)

        Dim l As New List(Of String)

        Dim str As String
        Dim broj_cvorova, broj_stanovnika, potrosnja, slobodna As Double

        broj_cvorova = 0

        ' The product of the two spin boxes is divided by 86400, the seconds in a day, giving a
        ' per-second figure to match the LPS units written later. For example, 100 and 150 give
        ' 15000 / 86400 = 0.17361, rounded to 0.1736.
        potrosnja = (NumericUpDown1.Value * NumericUpDown2.Value) / 86400
        potrosnja = Math.Round(potrosnja, 4)

        ' Every field variable starts as "0". A field the first entity's extended data does not
        ' reach is read as "0". Later entities keep whatever the previous entity left in fields
        ' their own data does not reach.
        id_l = "0"
        x1 = "0"
        id_p_c_z = "0"
        id_p_c_d = "0"
        id_p_c_h = "0"
        id_p_c_n = "0"
        id_p_c_b = "0"
        id_p_c_r = "0"
        id_p_c_s = "0"
        id_p_c_q = "0"
        id_p_l_b = "0"
        prec_r = "0"
        prec_b = "0"
        prec_s = "0"
        prec_c = "0"
        prec_d = "0"
        prec_e = "0"
        prec_a = "0"
        axx = "0"
        bxx = "0"
        dxx = "0"
        cxx = "0"
        exx = "0"
        id_p_c_x = "0"
        id_l_p = "0"
        id_l_z = "0"
        id_lin = "0"
        id_p_c = "0"
        id_b = "0"
        x2 = "0"
        y2 = "0"

        Dim AcSelPrev As PromptSelectionResult
        Dim AcValRec As SelectionSet


        Dim TipoConFiltro As Object
        Dim AcTypRec() As TypedValue


        ReDim AcTypRec(0 To 4)

        ' The filter keeps only entities with extended data registered under the application name
        ' "ESScad", and of the listed entity types. The <or ... or> operator pair makes either
        ' type acceptable.
        AcTypRec(0) = New TypedValue(1001, "ESScad")
        AcTypRec(1) = New TypedValue(CInt(DxfCode.Operator), "<or")
        AcTypRec(2) = New TypedValue(0, "Line,")
        AcTypRec(3) = New TypedValue(0, "INSERT")
        AcTypRec(4) = New TypedValue(CInt(DxfCode.Operator), "or>")

        Dim acSelFtrPrev As New SelectionFilter(AcTypRec)

        AcSelPrev = acDoc.Editor.GetSelection(acSelFtrPrev)

        ' A cancelled or failed selection ends the command with nothing written and the form still
        ' hidden.
        If AcSelPrev.Status <> PromptStatus.OK Then
            Exit Sub
        End If

        Using AcAppPrev As Transaction = acCurDb.TransactionManager.StartTransaction()

            If AcSelPrev.Status = PromptStatus.OK Then
                AcValRec = AcSelPrev.Value
                Dim IdArrayConTypoPrev As Teigha.DatabaseServices.ObjectIdCollection
                IdArrayConTypoPrev = New Teigha.DatabaseServices.ObjectIdCollection(AcValRec.GetObjectIds)

                Dim acEntPrev As Teigha.DatabaseServices.Entity

                ' First pass, over block references only. All junctions must be known before any
                ' line is examined, because pipes are accepted only when both ends match a stored
                ' junction position.
                For Each TipoConFiltro In IdArrayConTypoPrev

                    acEntPrev = AcAppPrev.GetObject(TipoConFiltro, Teigha.DatabaseServices.OpenMode.ForRead)

                    If TypeOf (acEntPrev) Is Teigha.DatabaseServices.BlockReference Then
                        Dim acBr As Teigha.DatabaseServices.BlockReference
                        acBr = CType(acEntPrev, Teigha.DatabaseServices.BlockReference)

                        Dim n_pod As Integer = 0

                        ' The extended data is a list of typed values. Item 0 is the application
                        ' name, so real fields start at position 1.
                        Dim rbPrev As Teigha.DatabaseServices.ResultBuffer = acEntPrev.GetXDataForApplication("ESScad")

                        ' One selected block without ESScad data ends the whole command here. The
                        ' transaction is disposed without a commit and no file is written.
                        If rbPrev Is Nothing Then
                            Exit Sub
                        End If


                        Dim tvPrev As Teigha.DatabaseServices.TypedValue


                        ' n_pod is the zero-based position in the extended data. Positions 1 to 30
                        ' are copied into the field variables as text. Extra positions are
                        ' ignored, and positions that are not present leave their variable
                        ' unchanged.
                        For Each tvPrev In rbPrev
                            If n_pod = 1 Then
                                x1 = tvPrev.Value.ToString
                            End If
                            If n_pod = 2 Then
                                id_p_c_z = tvPrev.Value.ToString
                            End If
                            If n_pod = 3 Then
                                id_p_c_d = tvPrev.Value.ToString
                            End If
                            If n_pod = 4 Then
                                id_p_c_h = tvPrev.Value.ToString
                            End If
                            If n_pod = 5 Then
                                id_p_c_n = tvPrev.Value.ToString
                            End If
                            If n_pod = 6 Then
                                id_p_c_b = tvPrev.Value.ToString
                            End If
                            If n_pod = 7 Then
                                id_p_c_r = tvPrev.Value.ToString
                            End If
                            If n_pod = 8 Then
                                id_p_c_s = tvPrev.Value.ToString
                            End If
                            If n_pod = 9 Then
                                id_p_c_q = tvPrev.Value.ToString
                            End If
                            If n_pod = 10 Then
                                id_p_l_b = tvPrev.Value.ToString
                            End If
                            If n_pod = 11 Then
                                prec_r = tvPrev.Value.ToString
                            End If
                            If n_pod = 12 Then
                                prec_b = tvPrev.Value.ToString
                            End If
                            If n_pod = 13 Then
                                prec_s = tvPrev.Value.ToString
                            End If
                            If n_pod = 14 Then
                                prec_c = tvPrev.Value.ToString
                            End If
                            If n_pod = 15 Then
                                prec_d = tvPrev.Value.ToString
                            End If
                            If n_pod = 16 Then
                                prec_e = tvPrev.Value.ToString
                            End If
                            If n_pod = 17 Then
                                prec_a = tvPrev.Value.ToString
                            End If


                            If n_pod = 18 Then
                                axx = tvPrev.Value.ToString
                            End If
                            If n_pod = 19 Then
                                bxx = tvPrev.Value.ToString
                            End If
                            If n_pod = 20 Then
                                dxx = tvPrev.Value.ToString
                            End If
                            If n_pod = 21 Then
                                cxx = tvPrev.Value.ToString
                            End If
                            If n_pod = 22 Then
                                exx = tvPrev.Value.ToString
                            End If
                            If n_pod = 23 Then
                                id_p_c_x = tvPrev.Value.ToString
                            End If
                            If n_pod = 24 Then
                                id_l_p = tvPrev.Value.ToString
                            End If
                            If n_pod = 25 Then
                                id_l_z = tvPrev.Value.ToString
                            End If
                            If n_pod = 26 Then
                                id_lin = tvPrev.Value.ToString
                            End If
                            If n_pod = 27 Then
                                id_p_c = tvPrev.Value.ToString
                            End If
                            If n_pod = 28 Then
                                id_b = tvPrev.Value.ToString
                            End If
                            If n_pod = 29 Then
                                x2 = tvPrev.Value.ToString
                            End If
                            If n_pod = 30 Then
                                y2 = tvPrev.Value.ToString
                            End If


                            n_pod += 1
                        Next

                        Dim probaPrev As Double
                        probaPrev = 0.6

                        ' The separator is detected by formatting 0.6 with the current culture.
                        ' Its second character is "." or ",", and every numeric field is rewritten
                        ' to use that same separator so that IsNumeric and CDbl accept it. For
                        ' example, under a comma culture 0.6 prints as "0,6", so a stored "12.35"
                        ' becomes "12,35".
                        If Mid(probaPrev.ToString, 2, 1) = "." Then
                            id_p_c_z = id_p_c_z.Replace(",", ".")
                            id_p_c_d = id_p_c_d.Replace(",", ".")
                            id_p_c_h = id_p_c_h.Replace(",", ".")
                            id_p_c_n = id_p_c_n.Replace(",", ".")
                            id_p_c_b = id_p_c_b.Replace(",", ".")
                            id_p_c_r = id_p_c_r.Replace(",", ".")
                            id_p_c_s = id_p_c_s.Replace(",", ".")
                            id_p_c_q = id_p_c_q.Replace(",", ".")
                            id_p_l_b = id_p_l_b.Replace(",", ".")
                            prec_r = prec_r.Replace(",", ".")
                            prec_b = prec_b.Replace(",", ".")
                            prec_s = prec_s.Replace(",", ".")
                            prec_c = prec_c.Replace(",", ".")
                            prec_d = prec_d.Replace(",", ".")
                            prec_e = prec_e.Replace(",", ".")
                            prec_a = prec_a.Replace(",", ".")
                            axx = axx.Replace(",", ".")
                            bxx = bxx.Replace(",", ".")
                            dxx = dxx.Replace(",", ".")
                            cxx = cxx.Replace(",", ".")
                            exx = exx.Replace(",", ".")
                            id_p_c_x = id_p_c_x.Replace(",", ".")
                            id_l_p = id_l_p.Replace(",", ".")
                            id_l_z = id_l_z.Replace(",", ".")
                            id_lin = id_lin.Replace(",", ".")
                            id_p_c = id_p_c.Replace(",", ".")
                            id_b = id_b.Replace(",", ".")
                            x2 = x2.Replace(",", ".")
                            y2 = y2.Replace(",", ".")


                        End If

                        If Mid(probaPrev.ToString, 2, 1) = "," Then
                            id_p_c_z = id_p_c_z.Replace(".", ",")
                            id_p_c_d = id_p_c_d.Replace(".", ",")
                            id_p_c_h = id_p_c_h.Replace(".", ",")
                            id_p_c_n = id_p_c_n.Replace(".", ",")
                            id_p_c_b = id_p_c_b.Replace(".", ",")
                            id_p_c_r = id_p_c_r.Replace(".", ",")
                            id_p_c_s = id_p_c_s.Replace(".", ",")
                            id_p_c_q = id_p_c_q.Replace(".", ",")
                            id_p_l_b = id_p_l_b.Replace(".", ",")
                            prec_r = prec_r.Replace(".", ",")
                            prec_b = prec_b.Replace(".", ",")
                            prec_s = prec_s.Replace(".", ",")
                            prec_c = prec_c.Replace(".", ",")
                            prec_d = prec_d.Replace(".", ",")
                            prec_e = prec_e.Replace(".", ",")
                            prec_a = prec_a.Replace(".", ",")
                            axx = axx.Replace(".", ",")
                            bxx = bxx.Replace(".", ",")
                            dxx = dxx.Replace(".", ",")
                            cxx = cxx.Replace(".", ",")
                            exx = exx.Replace(".", ",")
                            id_p_c_x = id_p_c_x.Replace(".", ",")
                            id_l_p = id_l_p.Replace(".", ",")
                            id_l_z = id_l_z.Replace(".", ",")
                            id_lin = id_lin.Replace(".", ",")
                            id_p_c = id_p_c.Replace(".", ",")
                            id_b = id_b.Replace(".", ",")
                            x2 = x2.Replace(".", ",")
                            y2 = y2.Replace(".", ",")
                        End If

                        ' Only blocks whose field 2 is exactly "REVIZIJSKO OKNO" become junctions.
                        ' Other blocks are read but add nothing.
                        If id_p_c_z = "REVIZIJSKO OKNO" Then
                            Dim postojeci_cvor As Integer = 0
                            ' A block counts as a repeat of a stored junction when both X and Y
                            ' lie strictly within 0.15 of it. With a junction at (10.00, 5.00), a
                            ' block at (10.10, 4.90) is a repeat, but one at (10.15, 5.00) is new
                            ' because 10.15 is not below 10.15. With no junctions stored yet, the
                            ' loop does not run.
                            For indeks_cvora = 0 To l.Count - 1
                                If acBr.Position.Y < cvorovi_y(indeks_cvora) + 0.15 And acBr.Position.Y > cvorovi_y(indeks_cvora) - 0.15 Then

                                    If acBr.Position.X < cvorovi_x(indeks_cvora) + 0.15 And acBr.Position.X > cvorovi_x(indeks_cvora) - 0.15 Then

                                        postojeci_cvor = 1

                                        Exit For
                                    End If
                                End If
                            Next
                            ' A new junction is stored only if field 9 is numeric; its rounded
                            ' value fills the elevation column. Field 5 becomes the junction name.
                            ' Position is rounded to two decimals, so later matches compare
                            ' against the rounded point.
                            If postojeci_cvor = 0 AndAlso IsNumeric(id_p_c_q) Then
                                l.Add(id_p_c_n)
                                id_c.Add(0)

                                cvorovi_x.Add(Math.Round(acBr.Position.X, 2))
                                cvorovi_y.Add(Math.Round(acBr.Position.Y, 2))

                                cvorovi_d.Add(Math.Round(CDbl(id_p_c_q), 2))

                                ' When TextBox1 holds exactly one character, junctions whose name
                                ' contains it get no demand and are left out of broj_cvorova. For
                                ' example, with "R", a node "R1" gets 0 and a node "12" gets 1. An
                                ' empty or longer text makes every junction a consumer.
                                If TextBox1.Text.Length = 1 Then
                                    If InStr(id_p_c_n, TextBox1.Text) = 0 Then
                                        potrosaci_c.Add(1)
                                        broj_cvorova += 1
                                    Else
                                        potrosaci_c.Add(0)
                                    End If
                                Else
                                    potrosaci_c.Add(1)
                                    broj_cvorova += 1
                                End If

                            End If
                        End If

                    End If
                Next


                ' Second pass, over lines, matching pipe ends against the junction list filled
                ' above.
                For Each TipoConFiltro In IdArrayConTypoPrev

                    acEntPrev = AcAppPrev.GetObject(TipoConFiltro, Teigha.DatabaseServices.OpenMode.ForRead)

                    If TypeOf (acEntPrev) Is Teigha.DatabaseServices.Line Then
                        Dim acBr As Teigha.DatabaseServices.Line
                        acBr = CType(acEntPrev, Teigha.DatabaseServices.Line)

                        Dim n_pod As Integer = 0

                        Dim rbPrev As Teigha.DatabaseServices.ResultBuffer = acEntPrev.GetXDataForApplication("ESScad")

                        ' As in the first pass, a selected line without ESScad data ends the
                        ' command with nothing written.
                        If rbPrev Is Nothing Then
                            Exit Sub
                        End If


                        Dim tvPrev As Teigha.DatabaseServices.TypedValue


                        For Each tvPrev In rbPrev
                            If n_pod = 1 Then
                                x1 = tvPrev.Value.ToString
                            End If
                            If n_pod = 2 Then
                                id_p_c_z = tvPrev.Value.ToString
                            End If
                            If n_pod = 3 Then
                                id_p_c_d = tvPrev.Value.ToString
                            End If
                            If n_pod = 4 Then
                                id_p_c_h = tvPrev.Value.ToString
                            End If
                            If n_pod = 5 Then
                                id_p_c_n = tvPrev.Value.ToString
                            End If
                            If n_pod = 6 Then
                                id_p_c_b = tvPrev.Value.ToString
                            End If
                            If n_pod = 7 Then
                                id_p_c_r = tvPrev.Value.ToString
                            End If
                            If n_pod = 8 Then
                                id_p_c_s = tvPrev.Value.ToString
                            End If
                            If n_pod = 9 Then
                                id_p_c_q = tvPrev.Value.ToString
                            End If
                            If n_pod = 10 Then
                                id_p_l_b = tvPrev.Value.ToString
                            End If
                            If n_pod = 11 Then
                                prec_r = tvPrev.Value.ToString
                            End If
                            If n_pod = 12 Then
                                prec_b = tvPrev.Value.ToString
                            End If
                            If n_pod = 13 Then
                                prec_s = tvPrev.Value.ToString
                            End If
                            If n_pod = 14 Then
                                prec_c = tvPrev.Value.ToString
                            End If
                            If n_pod = 15 Then
                                prec_d = tvPrev.Value.ToString
                            End If
                            If n_pod = 16 Then
                                prec_e = tvPrev.Value.ToString
                            End If
                            If n_pod = 17 Then
                                prec_a = tvPrev.Value.ToString
                            End If


                            If n_pod = 18 Then
                                axx = tvPrev.Value.ToString
                            End If
                            If n_pod = 19 Then
                                bxx = tvPrev.Value.ToString
                            End If
                            If n_pod = 20 Then
                                dxx = tvPrev.Value.ToString
                            End If
                            If n_pod = 21 Then
                                cxx = tvPrev.Value.ToString
                            End If
                            If n_pod = 22 Then
                                exx = tvPrev.Value.ToString
                            End If
                            If n_pod = 23 Then
                                id_p_c_x = tvPrev.Value.ToString
                            End If
                            If n_pod = 24 Then
                                id_l_p = tvPrev.Value.ToString
                            End If
                            If n_pod = 25 Then
                                id_l_z = tvPrev.Value.ToString
                            End If
                            If n_pod = 26 Then
                                id_lin = tvPrev.Value.ToString
                            End If
                            If n_pod = 27 Then
                                id_p_c = tvPrev.Value.ToString
                            End If
                            If n_pod = 28 Then
                                id_b = tvPrev.Value.ToString
                            End If
                            If n_pod = 29 Then
                                x2 = tvPrev.Value.ToString
                            End If
                            If n_pod = 30 Then
                                y2 = tvPrev.Value.ToString
                            End If

                            n_pod += 1

                        Next

                        Dim probaPrev As Double
                        probaPrev = 0.6

                        ' This is the same separator normalisation as for blocks. It lets
                        ' IsNumeric and CDbl on field 5 below work under the current culture.
                        If Mid(probaPrev.ToString, 2, 1) = "." Then
                            id_p_c_z = id_p_c_z.Replace(",", ".")
                            id_p_c_d = id_p_c_d.Replace(",", ".")
                            id_p_c_h = id_p_c_h.Replace(",", ".")
                            id_p_c_n = id_p_c_n.Replace(",", ".")
                            id_p_c_b = id_p_c_b.Replace(",", ".")
                            id_p_c_r = id_p_c_r.Replace(",", ".")
                            id_p_c_s = id_p_c_s.Replace(",", ".")
                            id_p_c_q = id_p_c_q.Replace(",", ".")
                            id_p_l_b = id_p_l_b.Replace(",", ".")
                            prec_r = prec_r.Replace(",", ".")
                            prec_b = prec_b.Replace(",", ".")
                            prec_s = prec_s.Replace(",", ".")
                            prec_c = prec_c.Replace(",", ".")
                            prec_d = prec_d.Replace(",", ".")
                            prec_e = prec_e.Replace(",", ".")
                            prec_a = prec_a.Replace(",", ".")
                            axx = axx.Replace(",", ".")
                            bxx = bxx.Replace(",", ".")
                            dxx = dxx.Replace(",", ".")
                            cxx = cxx.Replace(",", ".")
                            exx = exx.Replace(",", ".")
                            id_p_c_x = id_p_c_x.Replace(",", ".")
                            id_l_p = id_l_p.Replace(",", ".")
                            id_l_z = id_l_z.Replace(",", ".")
                            id_lin = id_lin.Replace(",", ".")
                            id_p_c = id_p_c.Replace(",", ".")
                            id_b = id_b.Replace(",", ".")
                            x2 = x2.Replace(",", ".")
                            y2 = y2.Replace(",", ".")


                        End If

                        If Mid(probaPrev.ToString, 2, 1) = "," Then
                            id_p_c_z = id_p_c_z.Replace(".", ",")
                            id_p_c_d = id_p_c_d.Replace(".", ",")
                            id_p_c_h = id_p_c_h.Replace(".", ",")
                            id_p_c_n = id_p_c_n.Replace(".", ",")
                            id_p_c_b = id_p_c_b.Replace(".", ",")
                            id_p_c_r = id_p_c_r.Replace(".", ",")
                            id_p_c_s = id_p_c_s.Replace(".", ",")
                            id_p_c_q = id_p_c_q.Replace(".", ",")
                            id_p_l_b = id_p_l_b.Replace(".", ",")
                            prec_r = prec_r.Replace(".", ",")
                            prec_b = prec_b.Replace(".", ",")
                            prec_s = prec_s.Replace(".", ",")
                            prec_c = prec_c.Replace(".", ",")
                            prec_d = prec_d.Replace(".", ",")
                            prec_e = prec_e.Replace(".", ",")
                            prec_a = prec_a.Replace(".", ",")
                            axx = axx.Replace(".", ",")
                            bxx = bxx.Replace(".", ",")
                            dxx = dxx.Replace(".", ",")
                            cxx = cxx.Replace(".", ",")
                            exx = exx.Replace(".", ",")
                            id_p_c_x = id_p_c_x.Replace(".", ",")
                            id_l_p = id_l_p.Replace(".", ",")
                            id_l_z = id_l_z.Replace(".", ",")
                            id_lin = id_lin.Replace(".", ",")
                            id_p_c = id_p_c.Replace(".", ",")
                            id_b = id_b.Replace(".", ",")
                            x2 = x2.Replace(".", ",")
                            y2 = y2.Replace(".", ",")
                        End If

                        ' Only lines whose field 2 is "CIJEV" are pipe candidates, and lines on
                        ' layer ESS_S_CIJEV are skipped.
                        If id_p_c_z = "CIJEV" Then
                            If acBr.Layer <> "ESS_S_CIJEV" Then
                                Dim imeC As String = ""
                                Dim imeK As String = ""
                                Dim brojAC As Integer = 0

                                ' Each end is tested against every junction using the same strict
                                ' 0.15 box. Each hit counts toward brojAC and marks that junction
                                ' as connected, even when the line is later rejected. A line whose
                                ' two ends both fall on one junction also reaches 2, with imeC
                                ' equal to imeK.
                                For indeks_cvora = 0 To l.Count - 1
                                    If acBr.StartPoint.Y < cvorovi_y(indeks_cvora) + 0.15 And acBr.StartPoint.Y > cvorovi_y(indeks_cvora) - 0.15 Then
                                        If acBr.StartPoint.X < cvorovi_x(indeks_cvora) + 0.15 And acBr.StartPoint.X > cvorovi_x(indeks_cvora) - 0.15 Then

                                            imeC = l(indeks_cvora)
                                            id_c(indeks_cvora) = 1
                                            brojAC += 1
                                        End If
                                    End If


                                    If acBr.EndPoint.Y < cvorovi_y(indeks_cvora) + 0.15 And acBr.EndPoint.Y > cvorovi_y(indeks_cvora) - 0.15 Then
                                        If acBr.EndPoint.X < cvorovi_x(indeks_cvora) + 0.15 And acBr.EndPoint.X > cvorovi_x(indeks_cvora) - 0.15 Then

                                            imeK = l(indeks_cvora)
                                            id_c(indeks_cvora) = 1
                                            brojAC += 1
                                        End If
                                    End If

                                Next

                                ' Exactly two matches and a numeric field 5, which becomes the
                                ' diameter, are both required. Lines that touch zero, one or more
                                ' than two junctions produce no pipe.
                                If brojAC = 2 AndAlso IsNumeric(id_p_c_n) Then

                                    ' The pipe ID is "start-end" from the two node names. A
                                    ' further pipe between the same nodes in the same direction
                                    ' gets a running number appended.
                                    Dim idCijevi As String = imeC & "-" & imeK
                                    ' For example, with start node "7" and end node "9", the first
                                    ' pipe is "7-9", the next one the same way round is "7-9-2",
                                    ' and a third is "7-9-3". A pipe drawn from 9 to 7 is a
                                    ' separate ID, "9-7".
                                    Dim brojIsti As Integer = 1
                                    While p.Contains(idCijevi)
                                        brojIsti += 1
                                        idCijevi = imeC & "-" & imeK & "-" & brojIsti.ToString
                                    End While
                                    p.Add(idCijevi)
                                    imena_c_pripadajuci.Add(imeC)
                                    imena_c.Add(imeK)

                                    Dim xr, yr, duljina_cijevi, duljina_cijevi_zaokruzena As Double

                                    ' The length is the plan distance between the line's
                                    ' endpoints, ignoring Z, rounded to two decimals. For example,
                                    ' (0,0) to (3,4) gives 5.
                                    xr = (acBr.StartPoint.X - acBr.EndPoint.X) ^ 2
                                    yr = (acBr.StartPoint.Y - acBr.EndPoint.Y) ^ 2
                                    duljina_cijevi = Math.Sqrt(xr + yr)
                                    duljina_cijevi_zaokruzena = Math.Round(duljina_cijevi, 2)

                                    duljina_cijevi_epanet.Add(duljina_cijevi_zaokruzena)

                                    Dim promjer As Double
                                    promjer = CDbl(id_p_c_n)
                                    ' CStr formats with the current culture, so a comma may appear
                                    ' here. It is turned into a dot when the pipe line is written.
                                    promjer_cijevi.Add(CStr(promjer))

                                End If
                            End If
                        End If
                    End If
                Next
            End If


            ' Entities were only opened for reading; the commit just ends the transaction.
            AcAppPrev.Commit()
        End Using


        Dim imezav As String
        imezav = ""

        Dim br As Integer

        br = 0

        For i = 0 To id_c.Count - 1
            If id_c(i) = 0 Then
                If br = 0 Then
                    imezav = l(i)
                Else
                    imezav = imezav + " ; " + l(i)
                End If

                br = br + 1

            End If
        Next

        Dim potrosnja2 As Double

        ' This is the demand per consumer junction: the total divided evenly. For example, 0.1736
        ' over 4 consumers is 0.0434. When no junction is a consumer, broj_cvorova is 0 and the
        ' Double division yields Infinity, or NaN if the total is also 0, and that text is
        ' written.
        potrosnja2 = Math.Round((potrosnja / broj_cvorova), 4)

        potrosnja = Math.Round(potrosnja, 4)
        ' The two values come from the total times NumericUpDown3, and that result times
        ' NumericUpDown4. With the defaults 1.5 and 2 and a total of 0.1736, they are 0.2604 and
        ' 0.5208. They become multipliers in patterns 2 and 3.
        broj_stanovnika = potrosnja * NumericUpDown3.Value
        broj_stanovnika = Math.Round(broj_stanovnika, 4)

        slobodna = potrosnja * NumericUpDown3.Value * NumericUpDown4.Value
        slobodna = Math.Round(slobodna, 4)

        SaveFileDialog1.Filter = "INP Files (*.inp*)|*.inp"


        Dim prepis, nazivd, nazivd2 As String

        prepis = ""


        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            nazivd2 = SaveFileDialog1.FileName

            ' A trailing ".inp" or ".INP" is removed, so "mreza.inp" gives the base "mreza". Other
            ' casings such as ".Inp" stay in the base name.
            If Strings.Right(nazivd2, 4) = ".inp" Then
                nazivd2 = Strings.Left(nazivd2, nazivd2.Length - 4)
            End If
            If Strings.Right(nazivd2, 4) = ".INP" Then
                nazivd2 = Strings.Left(nazivd2, nazivd2.Length - 4)
            End If

            nazivd = nazivd2 & "_Uzorak_1.inp"
            Err.Clear()
            ' Each of the three files is created, or truncated if it already exists, by writing
            ' empty text. dodaj_upis_u_datoteku writes only to existing files, so without this
            ' step nothing would be written. Existing content is cleared before appending.
            My.Computer.FileSystem.WriteAllText(nazivd, prepis, False, System.Text.Encoding.Default)

            nazivd = nazivd2 & "_Uzorak_2.inp"
            My.Computer.FileSystem.WriteAllText(nazivd, prepis, False, System.Text.Encoding.Default)

            nazivd = nazivd2 & "_Uzorak_3.inp"
            My.Computer.FileSystem.WriteAllText(nazivd, prepis, False, System.Text.Encoding.Default)
            ' A file that can't be written is reported, and the command ends.
            If Err.Number <> 0 Then MsgBox(Err.Description) : Exit Sub

        Else
            Exit Sub
        End If


        Dim naziv_bez_nastavka, nazivd1 As String

        ' The base name is derived again from the same dialog result, with the same suffix rules
        ' as above.
        naziv_bez_nastavka = SaveFileDialog1.FileName


        If Strings.Right(naziv_bez_nastavka, 4) = ".inp" Then
            naziv_bez_nastavka = Strings.Left(naziv_bez_nastavka, naziv_bez_nastavka.Length - 4)
        End If
        If Strings.Right(naziv_bez_nastavka, 4) = ".INP" Then
            naziv_bez_nastavka = Strings.Left(naziv_bez_nastavka, naziv_bez_nastavka.Length - 4)
        End If

        nazivd1 = naziv_bez_nastavka

        ' Three files are written, identical except for the title number and the pattern number on
        ' every junction. Pass 0 uses pattern 1, pass 1 uses pattern 2 and pass 2 uses pattern 3.
        For q = 0 To 2

            If q = 0 Then
                nazivd1 = naziv_bez_nastavka & "_Uzorak_1.inp"
            End If

            If q = 1 Then
                nazivd1 = naziv_bez_nastavka & "_Uzorak_2.inp"
            End If

            If q = 2 Then
                nazivd1 = naziv_bez_nastavka & "_Uzorak_3.inp"
            End If


            Dim potrosnja_s, patterns As String


            ' The Double is turned into text with the current culture; a comma is turned into a
            ' dot when the junction line is written.
            potrosnja_s = potrosnja2

            patterns = 1

            If q = 0 Then
                patterns = 1
            End If
            If q = 1 Then
                patterns = 2
            End If
            If q = 2 Then
                patterns = 3
            End If


            Dim redni_broj_uzorka As Integer
            redni_broj_uzorka = q + 1

            dodaj_upis_u_datoteku("[TITLE]", nazivd1)
            dodaj_upis_u_datoteku("EPANET - UZORAK " + redni_broj_uzorka.ToString, nazivd1)
            dodaj_upis_u_datoteku("", nazivd1)
            dodaj_upis_u_datoteku("[JUNCTIONS]", nazivd1)

            ' Each junction line has, in order, the ID, the elevation (cvorovi_d), the demand and
            ' the pattern, as EPANET expects in [JUNCTIONS]. Non-consumers get demand 0, but still
            ' carry the pattern number.
            For j = 0 To l.Count - 1
                If potrosaci_c(j) = 1 Then
                    str = l(j) & "   " & cvorovi_d(j).ToString & "   " & potrosnja_s & "   " & patterns
                Else
                    str = l(j) & "   " & cvorovi_d(j).ToString & "   0   " & patterns
                End If

                ' All commas become dots so that EPANET reads decimals correctly. Any comma inside
                ' a node name also becomes a dot.
                str = str.Replace(",", ".")

                dodaj_upis_u_datoteku(str, nazivd1)
            Next


            dodaj_upis_u_datoteku("", nazivd1)
            dodaj_upis_u_datoteku("[OPTIONS]", nazivd1)

            ' These options are fixed for every file. "Pattern 1" sets the default demand pattern.
            dodaj_upis_u_datoteku("Units   LPS", nazivd1)
            dodaj_upis_u_datoteku("Headloss   H-W", nazivd1)
            dodaj_upis_u_datoteku("Specific Gravity   " + vbTab + "1", nazivd1)
            dodaj_upis_u_datoteku("Viscosity   1", nazivd1)
            dodaj_upis_u_datoteku("Trials   40", nazivd1)
            dodaj_upis_u_datoteku("Accuracy   0.000001", nazivd1)
            dodaj_upis_u_datoteku("CHECKFREQ   2", nazivd1)
            dodaj_upis_u_datoteku("MAXCHECK   10", nazivd1)
            dodaj_upis_u_datoteku("DAMPLIMIT   0", nazivd1)
            dodaj_upis_u_datoteku("Unbalanced   Continue 10", nazivd1)
            dodaj_upis_u_datoteku("Pattern   1", nazivd1)
            dodaj_upis_u_datoteku("Demand Multiplier  " + vbTab + "1.0", nazivd1)
            dodaj_upis_u_datoteku("Emitter Exponent   " + vbTab + "0.5", nazivd1)
            dodaj_upis_u_datoteku("Quality   None mg/L", nazivd1)
            dodaj_upis_u_datoteku("Diffusivity   1", nazivd1)
            dodaj_upis_u_datoteku("Tolerance   0.01", nazivd1)

            dodaj_upis_u_datoteku("", nazivd1)
            dodaj_upis_u_datoteku("[COORDINATES]", nazivd1)

            For j = 0 To l.Count - 1
                str = l(j) & "   " & cvorovi_x(j).ToString & "   " & cvorovi_y(j).ToString
                str = str.Replace(",", ".")
                dodaj_upis_u_datoteku(str, nazivd1)
            Next


            dodaj_upis_u_datoteku("", nazivd1)

            dodaj_upis_u_datoteku("[PIPES]", nazivd1)

            ' Pipe lines list the ID, start node, end node, length and diameter. They come
            ' straight from the parallel pipe lists in the order the pipes were found.
            For j = 0 To p.Count - 1
                str = p(j) & "   " & imena_c_pripadajuci(j) & "   " & imena_c(j) & "   " & duljina_cijevi_epanet(j) & "   " & promjer_cijevi(j)

                str = str.Replace(",", ".")
                dodaj_upis_u_datoteku(str, nazivd1)

            Next


            dodaj_upis_u_datoteku("", nazivd1)

            dodaj_upis_u_datoteku("[PATTERNS]", nazivd1)

            ' Pattern 1's multipliers depend on which of the three radio buttons is checked. Each
            ' choice writes four lines of six values.
            If RadioButton1.Checked = True Then
                dodaj_upis_u_datoteku("1   0   0   0   0   0.05   0.13", nazivd1)
                dodaj_upis_u_datoteku("1   0.12   0.05   0.02   0.04   0.02   0.08", nazivd1)
                dodaj_upis_u_datoteku("1   0.15   0.1   0   0.02   0.025   0.03", nazivd1)
                dodaj_upis_u_datoteku("1   0.04   0.06   0.1   0.06   0   0", nazivd1)
            End If

            If RadioButton2.Checked = True Then
                dodaj_upis_u_datoteku("1   0.02   0.01   0.0025   0.002   0.0015   0.018", nazivd1)
                dodaj_upis_u_datoteku("1   0.028   0.031   0.04   0.04   0.057   0.078", nazivd1)
                dodaj_upis_u_datoteku("1   0.099   0.099   0.088   0.047   0.031   0.03", nazivd1)
                dodaj_upis_u_datoteku("1   0.06   0.08   0.05   0.04   0.03   0.021", nazivd1)
            End If

            If RadioButton3.Checked = True Then
                dodaj_upis_u_datoteku("1   0.017   0.016   0.016   0.016   0.02   0.028", nazivd1)
                dodaj_upis_u_datoteku("1   0.047   0.055   0.057   0.057   0.057   0.058", nazivd1)
                dodaj_upis_u_datoteku("1   0.055   0.054   0.057   0.057   0.055   0.062", nazivd1)
                dodaj_upis_u_datoteku("1   0.06   0.051   0.041   0.035   0.025   0.02", nazivd1)
            End If


            ' Pattern 2 holds three multipliers: the total flow and the two products computed
            ' above. Pattern 3 holds only the last of them. Both go through the same comma-to-dot
            ' replacement.
            str = "2   " + potrosnja.ToString + "   " + broj_stanovnika.ToString + "   " + slobodna.ToString
            str = str.Replace(",", ".")
            dodaj_upis_u_datoteku(str, nazivd1)

            str = "3   " + slobodna.ToString
            str = str.Replace(",", ".")
            dodaj_upis_u_datoteku(str, nazivd1)


            dodaj_upis_u_datoteku("", nazivd1)

            ' The three files are complete here. Focus goes back to the CAD window and the form
            ' closes.
            dodaj_upis_u_datoteku("[END]", nazivd1)
        Next


        SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)

        Me.Close()


    End Sub

    ''' <summary>
    ''' Appends one line to the named file, opening and closing it on every call. A missing file is
    ''' skipped without error. The result is always True and is never read by the export.
    ''' </summary>
    Function dodaj_upis_u_datoteku(ByVal red_teksta As String, ByVal ime_dokumenta As String)
        If My.Computer.FileSystem.FileExists(ime_dokumenta) Then
            Dim provjera_dokumenta As System.IO.StreamWriter = System.IO.File.AppendText(ime_dokumenta)
            provjera_dokumenta.WriteLine(red_teksta)
            provjera_dokumenta.Flush()
            provjera_dokumenta.Close()
        End If
        Return (True)
    End Function

    Private Sub For_export1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' The defaults are set after the designer builds the controls. Checking RadioButton5 runs its
    ''' handler whenever it changes the state, which loads the factors 1.5 and 2. Both factor boxes
    ''' start disabled, so only the preset values are used.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        RadioButton1.Checked = True
        RadioButton5.Checked = True
        NumericUpDown3.Enabled = False
        NumericUpDown4.Enabled = False

    End Sub

    ''' <summary>
    ''' Runs on every change of RadioButton10's state. It enables both factor boxes so the user can
    ''' type their own values in place of a preset.
    ''' </summary>
    Private Sub RadioButton10_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton10.CheckedChanged
        NumericUpDown3.Enabled = True
        NumericUpDown4.Enabled = True
    End Sub

    ''' <summary>
    ''' Each of the preset handlers below, from RadioButton4 to RadioButton9, locks the factor boxes
    ''' and loads one fixed pair. For example, 1.6 and 2.5 with a total of 0.1736 give 0.2778 and
    ''' 0.6944 in pattern 2.
    ''' </summary>
    Private Sub RadioButton4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton4.CheckedChanged
        NumericUpDown3.Enabled = False
        NumericUpDown4.Enabled = False

        NumericUpDown3.Value = 1.6
        NumericUpDown4.Value = 2.5
    End Sub

    ''' <summary>
    ''' This is the preset loaded at start-up through the constructor, giving the factors 1.5 and 2.
    ''' </summary>
    Private Sub RadioButton5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton5.CheckedChanged
        NumericUpDown3.Enabled = False
        NumericUpDown4.Enabled = False

        NumericUpDown3.Value = 1.5
        NumericUpDown4.Value = 2
    End Sub

    ''' <summary>
    ''' Preset pair 1.3 and 1.6. With a total of 0.1736 this gives 0.2257 and 0.3611.
    ''' </summary>
    Private Sub RadioButton6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton6.CheckedChanged
        NumericUpDown3.Enabled = False
        NumericUpDown4.Enabled = False

        NumericUpDown3.Value = 1.3
        NumericUpDown4.Value = 1.6
    End Sub

    ''' <summary>
    ''' Preset pair 1.3 and 1.4. With a total of 0.1736 this gives 0.2257 and 0.3159.
    ''' </summary>
    Private Sub RadioButton7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton7.CheckedChanged
        NumericUpDown3.Enabled = False
        NumericUpDown4.Enabled = False

        NumericUpDown3.Value = 1.3
        NumericUpDown4.Value = 1.4
    End Sub

    ''' <summary>
    ''' Preset pair 1.3 and 1.3. With a total of 0.1736 this gives 0.2257 and 0.2934.
    ''' </summary>
    Private Sub RadioButton8_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton8.CheckedChanged
        NumericUpDown3.Enabled = False
        NumericUpDown4.Enabled = False

        NumericUpDown3.Value = 1.3
        NumericUpDown4.Value = 1.3
    End Sub

    ''' <summary>
    ''' Preset pair 1.2 and 1.2. With a total of 0.1736 this gives 0.2083 and 0.25.
    ''' </summary>
    Private Sub RadioButton9_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton9.CheckedChanged
        NumericUpDown3.Enabled = False
        NumericUpDown4.Enabled = False

        NumericUpDown3.Value = 1.2
        NumericUpDown4.Value = 1.2
    End Sub
End Class
