' Resizes one element in the active drawing. It looks for lines on the given layer that carry
' extended data under the application name LEJER_C & "_P" and whose stored identifier matches.
' Those lines are moved vertically by the change in size or wall thickness, and their extended
' data is rewritten with the new size, ID/OD flag and thickness. The work runs in two passes, each
' under its own document lock and transaction: first the lines, then text objects marked TDN,
' which get a new "DN" label. Both passes parse the same seven-item record: application name,
' identifier, branch code, size, ID/OD flag, thickness and status.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Partial Module Module1_h


    ''' <summary>
    ''' OIB_C selects the element, and LEJER_C is both the layer and the prefix of the extended-data
    ''' application name. DN_CIJEVI, DN_ID and DEB_ST are the new size, its ID/OD flag and the wall
    ''' thickness, all as strings. The numeric strings are converted implicitly with the current
    ''' culture, so they must use its decimal separator. The function returns False on every path,
    ''' whether or not anything changed.
    ''' </summary>
    Public Function PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU(ByVal OIB_C As String, ByVal LEJER_C As String, ByVal DN_CIJEVI As String, ByVal DN_ID As String, ByVal DEB_ST As String)
        ' These hold one entity's record and are declared outside the loop. A record with fewer
        ' than seven items therefore leaves its later fields holding the previous entity's values.
        Dim OIB_IZ_XDATE As String = "0"
        Dim GRANA As String = "0"
        Dim VRIJEDNOST As String = "0"
        Dim FUNKC As String = "0"
        Dim IDOD As String = "0"
        Dim DEB As String = "0"
        Dim STATUS As String = "0"

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        ' The document lock is needed because the code writes to the active drawing; changes
        ' become permanent only at the Commit at the end of this block.
        Using DocLock As DocumentLock = doc.LockDocument
            Using tr As Transaction = db.TransactionManager.StartTransaction

                Dim Col As New ObjectIdCollection
                ' The three conditions are combined: an entity must carry extended data for
                ' LEJER_C & "_P", sit on layer LEJER_C and be a LINE. Lines on the layer without
                ' that record are never visited.
                Dim aFilterType(2) As TypedValue
                aFilterType.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), LEJER_C & "_P"), 0)  'LABEL
                aFilterType.SetValue(New TypedValue(CInt(DxfCode.LayerName), LEJER_C), 1) 'LAYER
                aFilterType.SetValue(New TypedValue(CInt(DxfCode.Start), "Line,"), 2)
                Dim aFilter As SelectionFilter = New SelectionFilter(aFilterType)
                Dim oEd As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                Dim oPsr As PromptSelectionResult

                ' SelectAll scans the whole drawing without prompting; if nothing matches, the
                ' status is not OK and the loop is skipped.
                oPsr = oEd.SelectAll(aFilter)
                If oPsr.Status = PromptStatus.OK Then

                    Dim oSs As SelectionSet = oPsr.Value
                    Col = New ObjectIdCollection(oSs.GetObjectIds())
                    For Each id In Col
                        ' Every match is opened for write because any of the branches below may
                        ' move it or replace its record.
                        Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                        If TypeOf ent Is Line Then
                            Dim kr As Line = ent
                            Dim i As Integer = 0
                            Dim rb As ResultBuffer = ent.GetXDataForApplication(LEJER_C & "_P")
                            If rb Is Nothing Then
                                ' Disposing the transaction without Commit aborts it. Any lines
                                ' already moved in this pass are rolled back, and the text pass
                                ' never runs.
                                tr.Dispose()
                                Return False
                            End If
                            ' Item 0 is the application name, so counting from 0 maps items 1 to 6
                            ' onto identifier, branch code, size, ID/OD flag, thickness and
                            ' status; items beyond 6 are ignored.
                            For Each tv As TypedValue In rb
                                If i = 1 Then OIB_IZ_XDATE = tv.Value.ToString()
                                If i = 2 Then GRANA = tv.Value.ToString()
                                If i = 3 Then VRIJEDNOST = tv.Value.ToString()
                                If i = 4 Then IDOD = tv.Value.ToString()
                                If i = 5 Then DEB = tv.Value.ToString()
                                If i = 6 Then STATUS = tv.Value.ToString()
                                i = i + 1
                            Next

                            Dim TEST As Double
                            TEST = 0.6
                            ' 0.6 formatted in the current culture is "0.6" or "0,6", so its
                            ' second character is the local decimal separator. Every field is
                            ' rewritten to use it, so the implicit String-to-Double conversions
                            ' below read both "4,5" and "4.5" as the same number. The identifier
                            ' is converted too, before it is compared with OIB_C.
                            If Mid(TEST.ToString, 2, 1) = "." Then OIB_IZ_XDATE = OIB_IZ_XDATE.Replace(",", ".") : GRANA = GRANA.Replace(",", ".") : VRIJEDNOST = VRIJEDNOST.Replace(",", ".") : IDOD = IDOD.Replace(",", ".") : DEB = DEB.Replace(",", ".") : STATUS = STATUS.Replace(",", ".")
                            If Mid(TEST.ToString, 2, 1) = "," Then OIB_IZ_XDATE = OIB_IZ_XDATE.Replace(".", ",") : GRANA = GRANA.Replace(".", ",") : VRIJEDNOST = VRIJEDNOST.Replace(".", ",") : IDOD = IDOD.Replace(".", ",") : DEB = DEB.Replace(".", ",") : STATUS = STATUS.Replace(".", ",")

                            'GLC
                            If OIB_IZ_XDATE = OIB_C And GRANA = "GLC" Then
                                ' A flag other than ID or OD is treated as ID with zero thickness;
                                ' both assignments after Else belong to the Else part.
                                If IDOD = "ID" Or IDOD = "OD" Then Else IDOD = "ID" : DEB = "0"
                                Dim DN_C As Double = DN_CIJEVI
                                ' Both sizes are put on an inner-diameter basis, so the difference
                                ' is the change of bore whichever flag was stored or supplied.
                                Dim STARI_DN_C As Double = VRIJEDNOST

                                If IDOD = "ID" Then STARI_DN_C = VRIJEDNOST
                                If DN_ID = "ID" Then DN_C = DN_CIJEVI

                                ' The stored size is reduced to an inner diameter. For example, OD
                                ' 110 with wall 10 gives 90. A new OD 125 with wall 10 gives 105,
                                ' so POMAK_Y = 15, and the line moves up by 0.015.
                                If IDOD = "OD" Then STARI_DN_C = VRIJEDNOST - (DEB * 2)
                                If DN_ID = "OD" Then DN_C = DN_CIJEVI - (DEB_ST * 2)

                                ' A positive difference moves the line up. The new size, flag and
                                ' thickness are stored below, so calling again with the same
                                ' arguments gives a difference of 0 and leaves the line in place.
                                Dim POMAK_Y As Double = DN_C - STARI_DN_C
                                If POMAK_Y <> 0 Then POMAK_Y = POMAK_Y * 0.001
                                ' Only Y changes; X is kept and Z is set to 0 for both end points.
                                kr.StartPoint = New Autodesk.AutoCAD.Geometry.Point3d(kr.StartPoint.X, kr.StartPoint.Y + POMAK_Y, 0)
                                kr.EndPoint = New Autodesk.AutoCAD.Geometry.Point3d(kr.EndPoint.X, kr.EndPoint.Y + POMAK_Y, 0)

                                'ZAPISIVANJE XDATE
                                Dim XDATA_TV(6) As TypedValue
                                ' The record is rebuilt in the order it was read, so the next run
                                ' parses it the same way. The new values are stored exactly as
                                ' passed, without the separator normalization.
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), LEJER_C & "_P"), 0)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), OIB_IZ_XDATE), 1)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), GRANA), 2)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_CIJEVI), 3)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_ID), 4)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DEB_ST), 5)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), STATUS), 6)
                                Dim XDATA_RB As New ResultBuffer(XDATA_TV)
                                ' OIB_IZ_XDATE, GRANA and STATUS are carried over unchanged, while the
                                ' size, ID/OD flag and thickness take the new values.
                                ent.XData = XDATA_RB

                            End If

                            'GLC1
                            If OIB_IZ_XDATE = OIB_C And GRANA = "GLC1" Then

                                ' This branch offsets the size by one wall thickness rather than
                                ' two: an ID has one thickness added and an OD one subtracted. For
                                ' example, stored ID 100 with wall 5 gives 105, and new OD 125
                                ' with wall 10 gives 115, so the line moves up by 0.010.
                                If IDOD = "ID" Or IDOD = "OD" Then Else IDOD = "ID" : DEB = "0"
                                Dim DN_C As Double = DN_CIJEVI
                                Dim STARI_DN_C As Double = VRIJEDNOST

                                ' CDbl is needed because + on two strings concatenates them
                                ' instead of adding; the subtraction lines below convert
                                ' implicitly.
                                If IDOD = "ID" Then STARI_DN_C = CDbl(VRIJEDNOST) + CDbl(DEB)
                                If DN_ID = "ID" Then DN_C = CDbl(DN_CIJEVI) + CDbl(DEB_ST)
                                If IDOD = "OD" Then STARI_DN_C = VRIJEDNOST - DEB
                                If DN_ID = "OD" Then DN_C = DN_CIJEVI - DEB_ST
                                Dim POMAK_Y As Double = DN_C - STARI_DN_C

                                If POMAK_Y <> 0 Then POMAK_Y = POMAK_Y * 0.001
                                kr.StartPoint = New Autodesk.AutoCAD.Geometry.Point3d(kr.StartPoint.X, kr.StartPoint.Y + POMAK_Y, 0)
                                kr.EndPoint = New Autodesk.AutoCAD.Geometry.Point3d(kr.EndPoint.X, kr.EndPoint.Y + POMAK_Y, 0)

                                'ZAPISIVANJE XDATE
                                Dim XDATA_TV(6) As TypedValue
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), LEJER_C & "_P"), 0)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), OIB_IZ_XDATE), 1)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), GRANA), 2)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_CIJEVI), 3)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_ID), 4)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DEB_ST), 5)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), STATUS), 6)
                                Dim XDATA_RB As New ResultBuffer(XDATA_TV)
                                ent.XData = XDATA_RB
                            End If


                            ' DLC lines keep their position; only their record takes the new size,
                            ' flag and thickness.
                            If OIB_IZ_XDATE = OIB_C And GRANA = "DLC" Then
                                Dim XDATA_TV(6) As TypedValue
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), LEJER_C & "_P"), 0)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), OIB_IZ_XDATE), 1)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), GRANA), 2)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_CIJEVI), 3)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_ID), 4)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DEB_ST), 5)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), STATUS), 6)
                                Dim XDATA_RB As New ResultBuffer(XDATA_TV)
                                ent.XData = XDATA_RB
                            End If

                            If OIB_IZ_XDATE = OIB_C And GRANA = "DLC1" Then

                                If IDOD = "ID" Or IDOD = "OD" Then Else IDOD = "ID" : DEB = "0"
                                ' Only the wall thickness matters here: the shift is new thickness
                                ' minus stored thickness, applied downward. For example, stored 5
                                ' and new 8 give 3, so both end points drop by 0.003, while a
                                ' thinner wall raises the line. A flag that was neither ID nor OD
                                ' zeroes DEB, so the full new thickness is used.
                                Dim POMAK_Y As Double = DEB_ST - DEB

                                If POMAK_Y <> 0 Then POMAK_Y = POMAK_Y * 0.001
                                kr.StartPoint = New Autodesk.AutoCAD.Geometry.Point3d(kr.StartPoint.X, kr.StartPoint.Y - POMAK_Y, 0)
                                kr.EndPoint = New Autodesk.AutoCAD.Geometry.Point3d(kr.EndPoint.X, kr.EndPoint.Y - POMAK_Y, 0)

                                'ZAPISIVANJE XDATE
                                Dim XDATA_TV(6) As TypedValue
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), LEJER_C & "_P"), 0)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), OIB_IZ_XDATE), 1)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), GRANA), 2)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_CIJEVI), 3)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_ID), 4)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DEB_ST), 5)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), STATUS), 6)
                                Dim XDATA_RB As New ResultBuffer(XDATA_TV)
                                ent.XData = XDATA_RB
                            End If

                            If OIB_IZ_XDATE = OIB_C And GRANA = "DEBS" Then
                                If IDOD = "ID" Or IDOD = "OD" Then Else IDOD = "ID" : DEB = "0"
                                ' This is the same thickness-only downward shift as DLC1; this
                                ' branch then also passes the moved points to the helpers below.
                                Dim POMAK_Y As Double = DEB_ST - DEB

                                If POMAK_Y <> 0 Then POMAK_Y = POMAK_Y * 0.001
                                kr.StartPoint = New Autodesk.AutoCAD.Geometry.Point3d(kr.StartPoint.X, kr.StartPoint.Y - POMAK_Y, 0)
                                kr.EndPoint = New Autodesk.AutoCAD.Geometry.Point3d(kr.EndPoint.X, kr.EndPoint.Y - POMAK_Y, 0)

                                'ZAPISIVANJE XDATE
                                Dim XDATA_TV(6) As TypedValue
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), LEJER_C & "_P"), 0)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), OIB_IZ_XDATE), 1)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), GRANA), 2)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_CIJEVI), 3)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DN_ID), 4)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), DEB_ST), 5)
                                XDATA_TV.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), STATUS), 6)
                                Dim XDATA_RB As New ResultBuffer(XDATA_TV)
                                ent.XData = XDATA_RB

                                'DUB POSTAVLJANJE

                                Dim NASTAVCI As String
                                ' Right keeps all but the first ten characters of the layer name;
                                ' for example, a 14-character name leaves its last 4. A name
                                ' shorter than ten characters makes the length negative, and Right
                                ' throws.
                                NASTAVCI = Right(LEJER_C, LEJER_C.Length - 10)
                                ' The helpers run after the line is moved, inside the still-open
                                ' transaction. PROMJENA_DUB_ISKOPA_L gets the new end-point Y and
                                ' PROMJENA_DUB_ISKOPA_D the new start-point Y. Each also gets the
                                ' value that oib_cijevi_poslije or oib_cijevi_prije returns for
                                ' this identifier and suffix.
                                Dim STRANA_PLUS As String = oib_cijevi_poslije(OIB_IZ_XDATE, NASTAVCI)
                                PROMJENA_DUB_ISKOPA_L(STRANA_PLUS, LEJER_C, kr.EndPoint.Y)
                                Dim STRANA_MINUS As String = oib_cijevi_prije(OIB_IZ_XDATE, NASTAVCI)
                                PROMJENA_DUB_ISKOPA_D(STRANA_MINUS, LEJER_C, kr.StartPoint.Y)
                            End If

                        End If
                    Next
                End If
                ' Commit makes all moves and record changes from this pass permanent before the
                ' text pass starts.
                tr.Commit()
                tr.Dispose()
            End Using
        End Using
        ' The text pass runs in a fresh lock and transaction, so it sees the committed lines; it
        ' uses the same layer and application filter but selects TEXT entities.
        Using DocLock As DocumentLock = doc.LockDocument
            Using tr As Transaction = db.TransactionManager.StartTransaction

                Dim Col As New ObjectIdCollection
                Dim aFilterType(2) As TypedValue
                aFilterType.SetValue(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), LEJER_C & "_P"), 0)  'LABEL
                aFilterType.SetValue(New TypedValue(CInt(DxfCode.LayerName), LEJER_C), 1) 'LAYER
                aFilterType.SetValue(New TypedValue(CInt(DxfCode.Start), "Text,"), 2)
                Dim aFilter As SelectionFilter = New SelectionFilter(aFilterType)
                Dim oEd As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                Dim oPsr As PromptSelectionResult

                oPsr = oEd.SelectAll(aFilter)
                If oPsr.Status = PromptStatus.OK Then

                    Dim oSs As SelectionSet = oPsr.Value
                    Col = New ObjectIdCollection(oSs.GetObjectIds())
                    For Each id In Col
                        Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                        If TypeOf ent Is DBText Then
                            Dim kr As DBText = ent
                            Dim i As Integer = 0
                            Dim rb As ResultBuffer = ent.GetXDataForApplication(LEJER_C & "_P")
                            If rb Is Nothing Then
                                ' As in the line pass, a text without the record aborts this
                                ' transaction, but line changes already committed stay.
                                tr.Dispose()
                                Return False
                            End If
                            For Each tv As TypedValue In rb
                                If i = 1 Then OIB_IZ_XDATE = tv.Value.ToString()
                                If i = 2 Then GRANA = tv.Value.ToString()
                                If i = 3 Then VRIJEDNOST = tv.Value.ToString()
                                If i = 4 Then IDOD = tv.Value.ToString()
                                If i = 5 Then DEB = tv.Value.ToString()
                                If i = 6 Then STATUS = tv.Value.ToString()
                                i = i + 1
                            Next

                            Dim TEST As Double
                            TEST = 0.6
                            ' The same separator normalization is repeated for each text record
                            ' before the identifier comparison.
                            If Mid(TEST.ToString, 2, 1) = "." Then OIB_IZ_XDATE = OIB_IZ_XDATE.Replace(",", ".") : GRANA = GRANA.Replace(",", ".") : VRIJEDNOST = VRIJEDNOST.Replace(",", ".") : IDOD = IDOD.Replace(",", ".") : DEB = DEB.Replace(",", ".") : STATUS = STATUS.Replace(",", ".")
                            If Mid(TEST.ToString, 2, 1) = "," Then OIB_IZ_XDATE = OIB_IZ_XDATE.Replace(".", ",") : GRANA = GRANA.Replace(".", ",") : VRIJEDNOST = VRIJEDNOST.Replace(".", ",") : IDOD = IDOD.Replace(".", ",") : DEB = DEB.Replace(".", ",") : STATUS = STATUS.Replace(".", ",")

                            ' Only the label string changes; the text's own record and position
                            ' are left as they were.
                            If OIB_IZ_XDATE = OIB_C And GRANA = "TDN" Then
                                kr.TextString = "DN" & DN_CIJEVI
                            End If
                        End If
                    Next
                End If

                tr.Commit()
                tr.Dispose()
            End Using
        End Using
        ' This is reached after both passes commit; callers cannot tell it apart from the early
        ' returns after an aborted pass.
        Return False
    End Function



End Module
