' Changes a pipe's diameter or wall thickness in the longitudinal profile of the active drawing by
' moving its tagged profile lines, rewriting their extended data and relabelling the matching
' text. Two transactions run in order. The first selects every Line on layer LEJER_C that carries
' xdata registered under LEJER_C & "_P". The second does the same for single-line Text. In both
' passes, only entities whose stored id equals OIB_C are changed. Each entity's xdata is read by
' position into the pl_ locals, and its kind field decides whether the line is raised, lowered,
' only re-tagged or, for DEBS, also handed to the neighbouring-pipe helpers. The function returns
' False on every path.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports System.Data.OleDb
Imports Bricscad.Windows
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Math

Partial Module crtanje_uzduznog_module
    ''' <summary>
    ''' DN_CIJEVI and DEB_ST are converted to Double implicitly, so they must parse under the
    ''' current culture. DN_ID says whether DN_CIJEVI is an inner ("ID") or outer ("OD") diameter.
    ''' Any other value leaves DN_CIJEVI used as given in the GLC and GLC1 cases.
    ''' </summary>
    Function PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU(ByVal OIB_C As String, ByVal LEJER_C As String, ByVal DN_CIJEVI As String, ByVal DN_ID As String, ByVal DEB_ST As String)
        ' These locals are declared once for the whole function and start as "0". An entity whose
        ' xdata has fewer entries keeps the previous entity's values in the fields it does not
        ' overwrite, and the text pass starts from whatever the last line left.
        Dim pl_predhodni = "0"
        Dim pl_vrsta = "0"
        Dim pl_kota = "0"
        Dim pl_profil = "0"
        Dim pl_dimenzija = "0"
        Dim pl_materijal = "0"
        Dim pl_debljina = "0"
        ' This is the only assignment to the result, so the caller receives False whether or not
        ' anything was changed.
        PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU = False

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        '------------------------------------POGLED Profil, linije cijevi--------------------------------------------------------------------
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim sset_profil_objekti As ObjectIdCollection = New ObjectIdCollection()
            Dim aTypes_profil_objekti(0 To 2) As TypedValue
            ' The three filter entries are combined with AND: registered application name, layer
            ' equal to LEJER_C, and entity type.
            aTypes_profil_objekti.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, LEJER_C & "_P"), 0)
            aTypes_profil_objekti.SetValue(New TypedValue(DxfCode.LayerName, LEJER_C), 1)
            aTypes_profil_objekti.SetValue(New TypedValue(DxfCode.Start, "Line,"), 2)
            Dim acSelFtr_profil_objekti As SelectionFilter = New SelectionFilter(aTypes_profil_objekti)
            Dim objEditor_profil_objekti As Editor = Application.DocumentManager.MdiActiveDocument.Editor()
            ' SelectAll scans the whole drawing without prompting. Any status other than OK, such
            ' as no matching entities, skips this pass, but the transaction is still committed
            ' below.
            Dim acSSPrompt_profil_objekti As PromptSelectionResult = objEditor_profil_objekti.SelectAll(acSelFtr_profil_objekti)
            If acSSPrompt_profil_objekti.Status = PromptStatus.OK Then
                Dim acSSet_profil_objekti = acSSPrompt_profil_objekti.Value
                sset_profil_objekti = New ObjectIdCollection(acSSet_profil_objekti.GetObjectIds)
                For Each objID As ObjectId In sset_profil_objekti
                    ' The entity is opened ForWrite because both its endpoints and its xdata may
                    ' be replaced.
                    Dim oEnt As Entity = acTrans.GetObject(objID, OpenMode.ForWrite)
                    If (TypeOf oEnt Is Line) Then
                        Dim l_profil As Line = oEnt
                        Dim acR As ResultBufferEnumerator
                        Dim acRb10 As ResultBuffer
                        Dim acRb10Value As TypedValue
                        Dim cnt As Integer = 0
                        acRb10 = l_profil.GetXDataForApplication(LEJER_C & "_P")
                        ' Disposing the transaction without Commit aborts it. Any lines already
                        ' moved in this pass are rolled back, and the text pass never runs.
                        If acRb10 Is Nothing Then
                            acTrans.Dispose()
                            Exit Function
                        End If
                        ' The xdata is read by position. Entry 0 is the application name, then 1
                        ' is the id, 2 the kind, 3 the diameter, 4 the ID/OD flag, 5 the wall
                        ' thickness and 6 the material, matching the layout written back below.
                        ' Entries after 6 are ignored.
                        acR = acRb10.GetEnumerator()
                        While acR.MoveNext
                            acRb10Value = acR.Current
                            If cnt = 1 Then
                                pl_predhodni = acRb10Value.Value.ToString()
                            End If
                            If cnt = 2 Then
                                pl_vrsta = acRb10Value.Value.ToString()
                            End If
                            If cnt = 3 Then
                                pl_kota = acRb10Value.Value.ToString()
                            End If
                            If cnt = 4 Then
                                pl_profil = acRb10Value.Value.ToString()
                            End If
                            If cnt = 5 Then
                                pl_dimenzija = acRb10Value.Value.ToString()
                            End If
                            If cnt = 6 Then
                                pl_materijal = acRb10Value.Value.ToString()
                            End If
                            cnt = cnt + 1
                        End While
                        ' Double.ToString uses the current culture, so the second character of 0.6
                        ' is the decimal separator: "0.6" gives "." and "0,6" gives ",". Every
                        ' field is then rewritten to use that separator, so that a stored "1,25"
                        ' becomes "1.25" under a dot culture and converts correctly to Double.
                        Dim test_decim As Double = 0.6
                        If Mid(test_decim.ToString, 2, 1) = "." Then
                            pl_predhodni = pl_predhodni.Replace(",", ".")
                            pl_vrsta = pl_vrsta.Replace(",", ".")
                            pl_kota = pl_kota.Replace(",", ".")
                            pl_profil = pl_profil.Replace(",", ".")
                            pl_dimenzija = pl_dimenzija.Replace(",", ".")
                            pl_materijal = pl_materijal.Replace(",", ".")
                        End If
                        If Mid(test_decim.ToString, 2, 1) = "," Then
                            pl_predhodni = pl_predhodni.Replace(".", ",")
                            pl_vrsta = pl_vrsta.Replace(".", ",")
                            pl_kota = pl_kota.Replace(".", ",")
                            pl_profil = pl_profil.Replace(".", ",")
                            pl_dimenzija = pl_dimenzija.Replace(".", ",")
                            pl_materijal = pl_materijal.Replace(".", ",")
                        End If
                        ' GLC compares inner diameters. The line is shifted by the change in inner
                        ' diameter, so a larger pipe moves up.
                        If pl_predhodni = OIB_C And pl_vrsta = "GLC" Then
                            ' The empty Then branch keeps "ID" and "OD" as stored. Any other flag
                            ' is treated as an inner diameter with zero wall, so the stored
                            ' diameter is used unchanged.
                            If pl_profil = "ID" Or pl_profil = "OD" Then
                            Else
                                pl_profil = "ID"
                                pl_dimenzija = "0"
                            End If
                            ' The implicit String-to-Double conversions here depend on the
                            ' separator normalisation above.
                            Dim dn_cijevi_ As Double = DN_CIJEVI
                            Dim promjer_cijevi_ As Double = pl_kota
                            If pl_profil = "ID" Then promjer_cijevi_ = pl_kota
                            If DN_ID = "ID" Then dn_cijevi_ = DN_CIJEVI
                            ' Example: the stored values are 200 as "OD" with a wall of 10, giving
                            ' an inner diameter of 180. The new values are 250 as "OD" with DEB_ST
                            ' 12, giving 226. The difference is 46, which is scaled to 0.046 and
                            ' added to Y.
                            If pl_profil = "OD" Then promjer_cijevi_ = pl_kota - (pl_dimenzija * 2)
                            If DN_ID = "OD" Then dn_cijevi_ = DN_CIJEVI - (DEB_ST * 2)
                            Dim VISINSKA_RAZLIKA As Double = dn_cijevi_ - promjer_cijevi_
                            ' The millimetre difference is scaled by 0.001 into drawing units.
                            ' Both endpoints get the same offset, and Z is forced to 0.
                            If VISINSKA_RAZLIKA <> 0 Then VISINSKA_RAZLIKA = VISINSKA_RAZLIKA * 0.001
                            l_profil.StartPoint = New Point3d(l_profil.StartPoint.X, l_profil.StartPoint.Y + VISINSKA_RAZLIKA, 0)
                            l_profil.EndPoint = New Point3d(l_profil.EndPoint.X, l_profil.EndPoint.Y + VISINSKA_RAZLIKA, 0)

                            ' Writing XData replaces this application's whole xdata on the entity.
                            ' Positions 3 to 5 now hold the new diameter, flag and wall, so the
                            ' next change is measured from these values.
                            Dim aTypes_190 As TypedValue() = New TypedValue(6) {}
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, LEJER_C & "_P"), 0)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_predhodni), 1)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_vrsta), 2)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_CIJEVI), 3)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_ID), 4)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DEB_ST), 5)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_materijal), 6)
                            Dim acRb10_190 As New ResultBuffer(aTypes_190)
                            l_profil.XData = acRb10_190
                        End If

                        ' GLC1 compares mean diameters. Inner plus one wall equals outer minus one
                        ' wall: ID 200 with a wall of 10 gives 210, and OD 220 with a wall of 10
                        ' also gives 210, so either flag yields the same reference.
                        If pl_predhodni = OIB_C And pl_vrsta = "GLC1" Then
                            If pl_profil = "ID" Or pl_profil = "OD" Then
                            Else
                                pl_profil = "ID"
                                pl_dimenzija = "0"
                            End If
                            Dim dn_cijevi_ As Double = DN_CIJEVI
                            Dim promjer_cijevi_ As Double = pl_kota
                            ' CDbl is used explicitly here so that the + adds numbers rather than
                            ' concatenating the two strings.
                            If pl_profil = "ID" Then promjer_cijevi_ = CDbl(pl_kota) + CDbl(pl_dimenzija)
                            If DN_ID = "ID" Then dn_cijevi_ = CDbl(DN_CIJEVI) + CDbl(DEB_ST)
                            If pl_profil = "OD" Then promjer_cijevi_ = pl_kota - pl_dimenzija
                            If DN_ID = "OD" Then dn_cijevi_ = DN_CIJEVI - DEB_ST
                            Dim VISINSKA_RAZLIKA As Double = dn_cijevi_ - promjer_cijevi_
                            If VISINSKA_RAZLIKA <> 0 Then VISINSKA_RAZLIKA = VISINSKA_RAZLIKA * 0.001
                            l_profil.StartPoint = New Point3d(l_profil.StartPoint.X, l_profil.StartPoint.Y + VISINSKA_RAZLIKA, 0)
                            l_profil.EndPoint = New Point3d(l_profil.EndPoint.X, l_profil.EndPoint.Y + VISINSKA_RAZLIKA, 0)

                            Dim aTypes_190 As TypedValue() = New TypedValue(6) {}
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, LEJER_C & "_P"), 0)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_predhodni), 1)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_vrsta), 2)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_CIJEVI), 3)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_ID), 4)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DEB_ST), 5)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_materijal), 6)
                            Dim acRb10_190 As New ResultBuffer(aTypes_190)
                            l_profil.XData = acRb10_190
                        End If

                        ' DLC lines keep their geometry. Only the stored diameter, flag and wall
                        ' are replaced.
                        If pl_predhodni = OIB_C And pl_vrsta = "DLC" Then
                            Dim acRb10_190 As ResultBuffer
                            Dim aTypes_190 As TypedValue() = New TypedValue(6) {}
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, LEJER_C & "_P"), 0)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_predhodni), 1)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_vrsta), 2)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_CIJEVI), 3)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_ID), 4)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DEB_ST), 5)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_materijal), 6)
                            acRb10_190 = New ResultBuffer(aTypes_190)
                            l_profil.XData = acRb10_190
                        End If

                        ' DLC1 lines move down by the change in wall thickness alone. Example: a
                        ' stored wall of 10 and a new DEB_ST of 12 give 2, which is scaled to
                        ' 0.002 and subtracted from Y.
                        If pl_predhodni = OIB_C And pl_vrsta = "DLC1" Then
                            If pl_profil = "ID" Or pl_profil = "OD" Then
                            Else
                                pl_profil = "ID"
                                pl_dimenzija = "0"
                            End If
                            ' If the stored flag was neither ID nor OD, pl_dimenzija was reset to
                            ' "0" above, so the whole new wall thickness is subtracted.
                            Dim VISINSKA_RAZLIKA As Double = DEB_ST - pl_dimenzija
                            If VISINSKA_RAZLIKA <> 0 Then VISINSKA_RAZLIKA = VISINSKA_RAZLIKA * 0.001
                            l_profil.StartPoint = New Point3d(l_profil.StartPoint.X, l_profil.StartPoint.Y - VISINSKA_RAZLIKA, 0)
                            l_profil.EndPoint = New Point3d(l_profil.EndPoint.X, l_profil.EndPoint.Y - VISINSKA_RAZLIKA, 0)

                            Dim aTypes_190 As TypedValue() = New TypedValue(6) {}
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, LEJER_C & "_P"), 0)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_predhodni), 1)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_vrsta), 2)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_CIJEVI), 3)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_ID), 4)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DEB_ST), 5)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_materijal), 6)
                            Dim acRb10_190 As New ResultBuffer(aTypes_190)
                            l_profil.XData = acRb10_190
                        End If

                        ' DEBS applies the same downward wall-change shift as DLC1. It then passes
                        ' the new end heights on to the neighbouring-pipe routines.
                        If pl_predhodni = OIB_C And pl_vrsta = "DEBS" Then
                            If pl_profil = "ID" Or pl_profil = "OD" Then
                            Else
                                pl_profil = "ID"
                                pl_dimenzija = "0"
                            End If
                            Dim VISINSKA_RAZLIKA As Double = DEB_ST - pl_dimenzija
                            If VISINSKA_RAZLIKA <> 0 Then VISINSKA_RAZLIKA = VISINSKA_RAZLIKA * 0.001
                            l_profil.StartPoint = New Point3d(l_profil.StartPoint.X, l_profil.StartPoint.Y - VISINSKA_RAZLIKA, 0)
                            l_profil.EndPoint = New Point3d(l_profil.EndPoint.X, l_profil.EndPoint.Y - VISINSKA_RAZLIKA, 0)

                            Dim aTypes_190 As TypedValue() = New TypedValue(6) {}
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, LEJER_C & "_P"), 0)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_predhodni), 1)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_vrsta), 2)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_CIJEVI), 3)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DN_ID), 4)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, DEB_ST), 5)
                            aTypes_190.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, pl_materijal), 6)
                            Dim acRb10_190 As New ResultBuffer(aTypes_190)
                            l_profil.XData = acRb10_190
                            ' This drops the first 10 characters of the layer name. A LEJER_C
                            ' shorter than 10 characters makes the length negative, and Right
                            ' throws.
                            Dim oib_cijevi As String = Right(LEJER_C, LEJER_C.Length - 10)
                            Dim oib_cijevi_poslijeOIB As String = oib_cijevi_poslije(pl_predhodni, oib_cijevi)
                            ' The calls come after the endpoints have been moved, so the shifted Y
                            ' values are passed. The end Y goes with the id from
                            ' oib_cijevi_poslije, and the start Y goes with the id from
                            ' oib_cijevi_prije.
                            PROMJENA_DUB_ISKOPA_L(oib_cijevi_poslijeOIB, LEJER_C, l_profil.EndPoint.Y)
                            Dim oib_cijevi_prijeOIB As String = oib_cijevi_prije(pl_predhodni, oib_cijevi)
                            PROMJENA_DUB_ISKOPA_D(oib_cijevi_prijeOIB, LEJER_C, l_profil.StartPoint.Y)
                        End If
                    End If
                Next
            End If
            ' Committing here makes the line changes permanent before the text pass starts. An
            ' early exit in the text pass therefore no longer undoes them.
            acTrans.Commit()
            acTrans.Dispose()
        End Using
        '------------------------------------------POGLED tekst: podaci o cijevi-------------------------------------------------------------------

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            ' The second pass uses the same filter pattern, restricted to "Text", so only DBText
            ' entities carrying the same application xdata are examined.
            Dim sset_profil_tekst As ObjectIdCollection = New ObjectIdCollection()
            Dim aTypes_profil_tekst(0 To 2) As TypedValue
            aTypes_profil_tekst.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, LEJER_C & "_P"), 0)
            aTypes_profil_tekst.SetValue(New TypedValue(DxfCode.LayerName, LEJER_C), 1)
            aTypes_profil_tekst.SetValue(New TypedValue(DxfCode.Start, "Text,"), 2)
            Dim acSelFtr_profil_tekst As SelectionFilter = New SelectionFilter(aTypes_profil_tekst)
            Dim objEditor_profil_tekst As Editor = Application.DocumentManager.MdiActiveDocument.Editor()
            Dim acSSPrompt_profil_tekst As PromptSelectionResult = objEditor_profil_tekst.SelectAll(acSelFtr_profil_tekst)
            If acSSPrompt_profil_tekst.Status = PromptStatus.OK Then
                Dim acSSet_profil_tekst = acSSPrompt_profil_tekst.Value
                sset_profil_tekst = New ObjectIdCollection(acSSet_profil_tekst.GetObjectIds)
                For Each objID As ObjectId In sset_profil_tekst
                    Dim oEnt As Entity = acTrans.GetObject(objID, OpenMode.ForWrite)
                    If (TypeOf oEnt Is DBText) Then
                        Dim l_profil As DBText = oEnt
                        Dim acR As ResultBufferEnumerator
                        Dim acRb10 As ResultBuffer
                        Dim acRb10Value As TypedValue
                        Dim cnt As Integer = 0
                        acRb10 = l_profil.GetXDataForApplication(LEJER_C & "_P")
                        ' Exiting here discards only text edits from this pass, because the line
                        ' changes were already committed.
                        If acRb10 Is Nothing Then
                            acTrans.Dispose()
                            Exit Function
                        End If
                        acR = acRb10.GetEnumerator()
                        While acR.MoveNext
                            acRb10Value = acR.Current
                            If cnt = 1 Then
                                pl_predhodni = acRb10Value.Value.ToString()
                            End If
                            If cnt = 2 Then
                                pl_vrsta = acRb10Value.Value.ToString()
                            End If
                            If cnt = 3 Then
                                pl_kota = acRb10Value.Value.ToString()
                            End If
                            If cnt = 4 Then
                                pl_profil = acRb10Value.Value.ToString()
                            End If
                            If cnt = 5 Then
                                pl_dimenzija = acRb10Value.Value.ToString()
                            End If
                            If cnt = 6 Then
                                pl_materijal = acRb10Value.Value.ToString()
                            End If
                            cnt = cnt + 1
                        End While
                        ' The same separator normalisation is repeated. Here it only affects the
                        ' id and kind strings that are compared below.
                        Dim test_decim As Double = 0.6
                        If Mid(test_decim.ToString, 2, 1) = "." Then
                            pl_predhodni = pl_predhodni.Replace(",", ".")
                            pl_vrsta = pl_vrsta.Replace(",", ".")
                            pl_kota = pl_kota.Replace(",", ".")
                            pl_profil = pl_profil.Replace(",", ".")
                            pl_dimenzija = pl_dimenzija.Replace(",", ".")
                            pl_materijal = pl_materijal.Replace(",", ".")
                        End If
                        If Mid(test_decim.ToString, 2, 1) = "," Then
                            pl_predhodni = pl_predhodni.Replace(".", ",")
                            pl_vrsta = pl_vrsta.Replace(".", ",")
                            pl_kota = pl_kota.Replace(".", ",")
                            pl_profil = pl_profil.Replace(".", ",")
                            pl_dimenzija = pl_dimenzija.Replace(".", ",")
                            pl_materijal = pl_materijal.Replace(".", ",")
                        End If
                        ' Only TDN labels of this pipe are rewritten. A DN_CIJEVI of "250" gives
                        ' "DN250", and neither DN_ID nor DEB_ST appears in the label.
                        If pl_predhodni = OIB_C And pl_vrsta = "TDN" Then
                            l_profil.TextString = "DN" & DN_CIJEVI
                        End If
                    End If
                Next
            End If
            ' Committing keeps the relabelled texts. If nothing matched the selection, the commit
            ' still happens but changes nothing.
            acTrans.Commit()
            acTrans.Dispose()
        End Using
    End Function

End Module
