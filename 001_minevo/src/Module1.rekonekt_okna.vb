' Reconnects a drawn pipe (a Line) to a manhole (a block reference) by reading each object's
' "ESScad" xdata into one shared set of string variables. The pipe's values are copied into the
' _prvo variables and the manhole's into the _drugo variables, because the second read overwrites
' the first. Each run is identified by a number cut from the object's layer name. That number
' selects the circles whose xdata holds the run's settings and its semicolon-separated member
' list. The pipe must be picked before the manhole, and labels send the code back to a prompt when
' a pick is refused. Once every check passes, both run numbers, both member lists and the
' manhole's insertion point go to one of two redraw routines, chosen by where the manhole and the
' pipe sit in their runs.
Imports Bricscad.ApplicationServices
Imports Bricscad.DatabaseServices
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports System.Runtime.Serialization.Formatters.Binary
Imports Newtonsoft.Json
Imports System.Management
Imports System.Runtime.InteropServices
Imports Bricscad.Internal

Partial Module Module1


    ''' <summary>
    ''' Reconnects a picked pipe to a picked manhole. Both are read from their "ElneVo" xdata. A
    ''' rotated run or a manhole of the pipe's own run is refused. The run is then either redrawn as
    ''' is, or renumbered and redrawn.
    ''' </summary>
    Public Function rekonekt_okna()
        ' With this in force, an exception in any statement ends the command. Open transactions
        ' are disposed without commit, and the error text is shown to the user.
        On Error GoTo Greska_rekonekt

        ' Holds the picked manhole's insertion point. It is set only when the second pick is a
        ' block reference, and it is passed unchanged to both redraw calls.
        Dim tocka_okna As Point3d
        ' txt1a takes the manhole's layer name and txt1e takes the pipe's. Their text after the
        ' first 10 characters is used as a run number, and comparing the two whole names detects a
        ' manhole on the pipe's own layer.
        Dim txt1a As String = ""
        ' Receives the member list read from the manhole run's circle; its last entry decides
        ' which redraw path runs.
        Dim txt1b As String = ""
        ' Receives the member list read from the pipe run's circle. If no such circle is found it
        ' stays empty, which skips the same-run check and gives the later index search a
        ' one-element list holding an empty string.
        Dim rez5 As String = ""
        Dim txt1e As String = ""
        ' The run number the reconnected part ends up in: either the pipe's own run number or a
        ' new one returned by nadi_broj_s2_i_napravi_krug_za_njega.
        Dim vel_broj As String = ""
        Dim up1b As String = "0"
        ' up1a receives xdata position 1 of whatever object was read last. It is reused for the
        ' pipe, the manhole and both run circles, so its value only means something right after
        ' each read.
        Dim up1a As String = "0"
        ' The _prvo copies keep the pipe's values and the _drugo copies keep the manhole's,
        ' because both xdata reads write into the same unsuffixed variables.
        Dim up1a_prvo, up1a_drugo As String
        ' The unsuffixed variables in this block receive xdata positions 2 to 19 in declaration
        ' order, from vrsta1 at position 2 to material_prihv1 at position 19.
        Dim vrsta1, vrsta1_prvo, vrsta1_drugo As String
        Dim duz1, duz1_prvo, duz1_drugo As String
        Dim zr1, zr1_prvo, zr1_drugo As String
        Dim kota_ulaz1, kota_ulaz1_prvo, kota_ulaz1_drugo As String
        Dim kota_izlaz1, kota_izlaz1_prvo, kota_izlaz1_drugo As String
        Dim pad1, pad1_prvo, pad1_drugo As String
        Dim materijal1, materijal1_prvo, materijal1_drugo As String
        Dim visina1, visina1_prvo, visina1_drugo As String
        Dim sirina1, sirina1_prvo, sirina1_drugo As String
        Dim promjer1, promjer1_prvo, promjer1_drugo As String
        Dim povrsina1, povrsina1_prvo, povrsina1_drugo As String
        Dim duz_prihv1, duz_prihv1_prvo, duz_prihv1_drugo As String
        Dim zr_prihv1, zr_prihv1_prvo, zr_prihv1_drugo As String
        Dim kota_ulaz_prihv1, kota_ulaz_prihv1_prvo, kota_ulaz_prihv1_drugo As String
        Dim visina_prihv1, visina_prihv1_prvo, visina_prihv1_drugo As String
        Dim sirina_prihv1, sirina_prihv1_prvo, sirina_prihv1_drugo As String
        Dim promjer_prihv1, promjer_prihv1_prvo, promjer_prihv1_drugo As String
        Dim material_prihv1, material_prihv1_prvo, material_prihv1_drugo As String
        ' Positions 20 to 30 fill vrsta2 through povrsina2, again in declaration order. Entries
        ' after position 30 are read past but not stored.
        Dim vrsta2, vrsta2_prvo, vrsta2_drugo As String
        Dim duz2, duz2_prvo, duz2_drugo As String
        Dim zr2, zr2_prvo, zr2_drugo As String
        Dim kota_ulaz2, kota_ulaz2_prvo, kota_ulaz2_drugo As String
        Dim kota_izlaz2, kota_izlaz2_prvo, kota_izlaz2_drugo As String
        Dim pad2, pad2_prvo, pad2_drugo As String
        Dim materijal2, materijal2_prvo, materijal2_drugo As String
        Dim visina2, visina2_prvo, visina2_drugo As String
        Dim sirina2, sirina2_prvo, sirina2_drugo As String
        Dim promjer2, promjer2_prvo, promjer2_drugo As String
        Dim povrsina2, povrsina2_prvo, povrsina2_drugo As String
        '***********************
        vrsta1 = "0"
        duz1 = "0"
        zr1 = "0"
        kota_ulaz1 = "0"
        kota_izlaz1 = "0"
        pad1 = "0"
        materijal1 = "0"
        visina1 = "0"
        sirina1 = "0"
        promjer1 = "0"
        povrsina1 = "0"
        duz_prihv1 = "0"
        zr_prihv1 = "0"
        kota_ulaz_prihv1 = "0"
        visina_prihv1 = "0"
        sirina_prihv1 = "0"
        promjer_prihv1 = "0"
        material_prihv1 = "0"
        vrsta2 = "0"
        duz2 = "0"
        zr2 = "0"
        kota_ulaz2 = "0"
        kota_izlaz2 = "0"
        pad2 = "0"
        materijal2 = "0"
        visina2 = "0"
        sirina2 = "0"
        promjer2 = "0"
        povrsina2 = "0"
        ' The snapshot copies also start as "0". Each group is overwritten from the working
        ' variables as soon as its pick has been read.
        up1a_prvo = "0"
        vrsta1_prvo = "0"
        duz1_prvo = "0"
        zr1_prvo = "0"
        kota_ulaz1_prvo = "0"
        kota_izlaz1_prvo = "0"
        pad1_prvo = "0"
        materijal1_prvo = "0"
        visina1_prvo = "0"

        '************
        sirina1_prvo = "0"
        promjer1_prvo = "0"
        povrsina1_prvo = "0"
        duz_prihv1_prvo = "0"
        zr_prihv1_prvo = "0"
        kota_ulaz_prihv1_prvo = "0"
        visina_prihv1_prvo = "0"
        sirina_prihv1_prvo = "0"
        promjer_prihv1_prvo = "0"
        material_prihv1_prvo = "0"
        vrsta2_prvo = "0"
        duz2_prvo = "0"
        zr2_prvo = "0"
        kota_ulaz2_prvo = "0"
        kota_izlaz2_prvo = "0"
        pad2_prvo = "0"
        materijal2_prvo = "0"
        visina2_prvo = "0"
        sirina2_prvo = "0"
        promjer2_prvo = "0"
        povrsina2_prvo = "0"
        up1a_drugo = "0"
        vrsta1_drugo = "0"
        duz1_drugo = "0"
        zr1_drugo = "0"
        kota_ulaz1_drugo = "0"
        kota_izlaz1_drugo = "0"
        pad1_drugo = "0"
        materijal1_drugo = "0"
        visina1_drugo = "0"

        '************
        sirina1_drugo = "0"
        promjer1_drugo = "0"
        povrsina1_drugo = "0"
        duz_prihv1_drugo = "0"
        zr_prihv1_drugo = "0"
        kota_ulaz_prihv1_drugo = "0"
        visina_prihv1_drugo = "0"
        sirina_prihv1_drugo = "0"
        promjer_prihv1_drugo = "0"
        material_prihv1_drugo = "0"
        vrsta2_drugo = "0"
        duz2_drugo = "0"
        zr2_drugo = "0"
        kota_ulaz2_drugo = "0"
        kota_izlaz2_drugo = "0"
        pad2_drugo = "0"
        materijal2_drugo = "0"
        visina2_drugo = "0"
        sirina2_drugo = "0"
        promjer2_drugo = "0"
        povrsina2_drugo = "0"


        ' The document and database are fetched once. The SelectAll calls further down fetch the
        ' active document's editor again each time.
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim dbase As Database = doc.Database


' Re-entered after a refused pipe: a line whose xdata kind is not "CIJEV", or one whose run
' settings mark it as rotated. Values read in the refused attempt stay in the shared variables
' until the next read overwrites them.
Re_1:

        Dim opt1 As New PromptEntityOptions(vbLf & "Oznacite cijev koju želite preusmjeriti:")
        Dim ed1 As Editor = doc.Editor
        opt1.SetRejectMessage("Niste oznacili dobar objekat:" + vbCrLf)
        Dim prest As Object
        ' The second argument demands an exact class match, so only Line entities are accepted and
        ' classes derived from Line are not.
        opt1.AddAllowedClass(GetType(Line), True)
        prest = ed1.GetEntity(opt1)

        ' prest is typed Object, so status and objectid are resolved late-bound at run time.
        Select Case prest.status
            Case PromptStatus.OK
                Dim trans As Transaction = dbase.TransactionManager.StartTransaction()
                Dim myEntity3 As Entity
                Using trans
                    ' Opens the entity inside the transaction just started. The layer name is
                    ' captured before the type test, whether or not the entity is a Line.
                    myEntity3 = prest.objectid.getobject(OpenMode.ForWrite)
                    txt1e = myEntity3.Layer
                    If TypeOf (myEntity3) Is Line Then
                        ' Registers the "ESScad" application name if the drawing lacks it. If the
                        ' line then has no such xdata, the transaction is disposed without a
                        ' commit, so a name added here is rolled back.
                        Dim tbl2 As RegAppTable = trans.GetObject(dbase.RegAppTableId, OpenMode.ForRead)
                        If tbl2.Has("ESScad") = False Then
                            tbl2.UpgradeOpen()
                            Dim record4 As New RegAppTableRecord
                            record4.Name = "ESScad"
                            tbl2.Add(record4)
                            trans.AddNewlyCreatedDBObject(record4, True)
                        End If
                        Dim kk As Integer = 0

                        ' The returned buffer holds only this application's entries, beginning
                        ' with the application-name entry itself.
                        Dim data As ResultBuffer = myEntity3.GetXDataForApplication("ESScad")
                        ' A line without "ESScad" xdata ends the whole command silently instead of
                        ' prompting again.
                        If data Is Nothing Then
                            tbl2.Dispose()
                            trans.Dispose()
                            Exit Function
                        End If
                        ' kk counts entries from 0, so position 0 (the application name) is
                        ' skipped and positions 1 to 30 map onto the fields. A list shorter than
                        ' 30 entries leaves the remaining fields with their earlier values.
                        For Each tv As TypedValue In data
                            If kk = 1 Then
                                up1a = tv.Value.ToString
                            End If
                            If kk = 2 Then
                                vrsta1 = tv.Value.ToString
                            End If
                            If kk = 3 Then
                                duz1 = tv.Value.ToString
                            End If
                            If kk = 4 Then
                                zr1 = tv.Value.ToString
                            End If
                            If kk = 5 Then
                                kota_ulaz1 = tv.Value.ToString
                            End If
                            If kk = 6 Then
                                kota_izlaz1 = tv.Value.ToString
                            End If
                            If kk = 7 Then
                                pad1 = tv.Value.ToString
                            End If
                            If kk = 8 Then
                                materijal1 = tv.Value.ToString
                            End If
                            If kk = 9 Then
                                visina1 = tv.Value.ToString
                            End If
                            If kk = 10 Then
                                sirina1 = tv.Value.ToString
                            End If
                            If kk = 11 Then
                                promjer1 = tv.Value.ToString
                            End If
                            If kk = 12 Then
                                povrsina1 = tv.Value.ToString
                            End If
                            If kk = 13 Then
                                duz_prihv1 = tv.Value.ToString
                            End If
                            If kk = 14 Then
                                zr_prihv1 = tv.Value.ToString
                            End If
                            If kk = 15 Then
                                kota_ulaz_prihv1 = tv.Value.ToString
                            End If
                            If kk = 16 Then
                                visina_prihv1 = tv.Value.ToString
                            End If
                            If kk = 17 Then
                                sirina_prihv1 = tv.Value.ToString
                            End If
                            If kk = 18 Then
                                promjer_prihv1 = tv.Value.ToString
                            End If
                            If kk = 19 Then
                                material_prihv1 = tv.Value.ToString
                            End If
                            If kk = 20 Then
                                vrsta2 = tv.Value.ToString
                            End If
                            If kk = 21 Then
                                duz2 = tv.Value.ToString
                            End If
                            If kk = 22 Then
                                zr2 = tv.Value.ToString
                            End If
                            If kk = 23 Then
                                kota_ulaz2 = tv.Value.ToString
                            End If
                            If kk = 24 Then
                                kota_izlaz2 = tv.Value.ToString
                            End If
                            If kk = 25 Then
                                pad2 = tv.Value.ToString
                            End If
                            If kk = 26 Then
                                materijal2 = tv.Value.ToString
                            End If
                            If kk = 27 Then
                                visina2 = tv.Value.ToString
                            End If
                            If kk = 28 Then
                                sirina2 = tv.Value.ToString
                            End If
                            If kk = 29 Then
                                promjer2 = tv.Value.ToString
                            End If
                            If kk = 30 Then
                                povrsina2 = tv.Value.ToString
                            End If
                            kk += 1
                        Next

                        ' Formats 0.6 in the current culture to find its decimal separator: "0.6"
                        ' has "." at character 2 and "0,6" has ",". Every listed field is
                        ' rewritten to that separator, so "1,25" becomes "1.25" under a dot
                        ' culture and "1.25" becomes "1,25" under a comma culture. Text fields
                        ' such as vrsta1 and the material fields are rewritten too. up1a is in
                        ' neither list and keeps its text as stored.
                        Dim mm = 0.6
                        If Mid(mm.ToString, 2, 1) = "." Then
                            vrsta1 = vrsta1.Replace(",", ".")
                            duz1 = duz1.Replace(",", ".")
                            zr1 = zr1.Replace(",", ".")
                            kota_ulaz1 = kota_ulaz1.Replace(",", ".")
                            kota_izlaz1 = kota_izlaz1.Replace(",", ".")
                            pad1 = pad1.Replace(",", ".")
                            materijal1 = materijal1.Replace(",", ".")
                            visina1 = visina1.Replace(",", ".")
                            sirina1 = sirina1.Replace(",", ".")
                            promjer1 = promjer1.Replace(",", ".")
                            povrsina1 = povrsina1.Replace(",", ".")
                            duz_prihv1 = duz_prihv1.Replace(",", ".")
                            zr_prihv1 = zr_prihv1.Replace(",", ".")
                            kota_ulaz_prihv1 = kota_ulaz_prihv1.Replace(",", ".")
                            visina_prihv1 = visina_prihv1.Replace(",", ".")
                            sirina_prihv1 = sirina_prihv1.Replace(",", ".")
                            promjer_prihv1 = promjer_prihv1.Replace(",", ".")
                            material_prihv1 = material_prihv1.Replace(",", ".")
                            vrsta2 = vrsta2.Replace(",", ".")
                            duz2 = duz2.Replace(",", ".")
                            zr2 = zr2.Replace(",", ".")
                            kota_ulaz2 = kota_ulaz2.Replace(",", ".")
                            kota_izlaz2 = kota_izlaz2.Replace(",", ".")
                            pad2 = pad2.Replace(",", ".")
                            materijal2 = materijal2.Replace(",", ".")
                            visina2 = visina2.Replace(",", ".")
                            sirina2 = sirina2.Replace(",", ".")
                            promjer2 = promjer2.Replace(",", ".")
                            povrsina2 = povrsina2.Replace(",", ".")
                        End If
                        If Mid(mm.ToString, 2, 1) = "," Then
                            vrsta1 = vrsta1.Replace(".", ",")
                            duz1 = duz1.Replace(".", ",")
                            zr1 = zr1.Replace(".", ",")
                            kota_ulaz1 = kota_ulaz1.Replace(".", ",")
                            kota_izlaz1 = kota_izlaz1.Replace(".", ",")
                            pad1 = pad1.Replace(".", ",")
                            materijal1 = materijal1.Replace(".", ",")
                            visina1 = visina1.Replace(".", ",")
                            sirina1 = sirina1.Replace(".", ",")
                            promjer1 = promjer1.Replace(".", ",")
                            povrsina1 = povrsina1.Replace(".", ",")
                            duz_prihv1 = duz_prihv1.Replace(".", ",")
                            zr_prihv1 = zr_prihv1.Replace(".", ",")
                            kota_ulaz_prihv1 = kota_ulaz_prihv1.Replace(".", ",")
                            visina_prihv1 = visina_prihv1.Replace(".", ",")
                            sirina_prihv1 = sirina_prihv1.Replace(".", ",")
                            promjer_prihv1 = promjer_prihv1.Replace(".", ",")
                            material_prihv1 = material_prihv1.Replace(".", ",")
                            vrsta2 = vrsta2.Replace(".", ",")
                            duz2 = duz2.Replace(".", ",")
                            zr2 = zr2.Replace(".", ",")
                            kota_ulaz2 = kota_ulaz2.Replace(".", ",")
                            kota_izlaz2 = kota_izlaz2.Replace(".", ",")
                            pad2 = pad2.Replace(".", ",")
                            materijal2 = materijal2.Replace(".", ",")
                            visina2 = visina2.Replace(".", ",")
                            sirina2 = sirina2.Replace(".", ",")
                            promjer2 = promjer2.Replace(".", ",")
                            povrsina2 = povrsina2.Replace(".", ",")
                        End If
                        ' The line itself is not changed; the commit only keeps an application
                        ' name that was newly registered above.
                        tbl2.Dispose()
                        trans.Commit()
                        trans.Dispose()

                    End If

                End Using


                ' Snapshot of the pipe's values, taken before the manhole read reuses the same
                ' variables.
                up1a_prvo = up1a
                vrsta1_prvo = vrsta1
                duz1_prvo = duz1
                zr1_prvo = zr1
                kota_ulaz1_prvo = kota_ulaz1
                kota_izlaz1_prvo = kota_izlaz1
                pad1_prvo = pad1
                materijal1_prvo = materijal1
                visina1_prvo = visina1
                sirina1_prvo = sirina1
                promjer1_prvo = promjer1
                povrsina1_prvo = povrsina1
                duz_prihv1_prvo = duz_prihv1
                zr_prihv1_prvo = zr_prihv1
                kota_ulaz_prihv1_prvo = kota_ulaz_prihv1
                visina_prihv1_prvo = visina_prihv1
                sirina_prihv1_prvo = sirina_prihv1
                promjer_prihv1_prvo = promjer_prihv1
                material_prihv1_prvo = material_prihv1
                vrsta2_prvo = vrsta2
                duz2_prvo = duz2
                zr2_prvo = zr2
                kota_ulaz2_prvo = kota_ulaz2
                kota_izlaz2_prvo = kota_izlaz2
                pad2_prvo = pad2
                materijal2_prvo = materijal2
                visina2_prvo = visina2
                sirina2_prvo = sirina2
                promjer2_prvo = promjer2
                povrsina2_prvo = povrsina2

                ' Only a pipe of kind "CIJEV" proceeds. Any other kind loops back to the pipe
                ' prompt without a message.
                If vrsta1 = "CIJEV" Then

                    ' Drops the first 10 characters of the pipe's layer name to get its run
                    ' number; a layer named "ESS_KANAL_12" gives "12". A layer name shorter than
                    ' 10 characters makes Right raise an error, which ends the command through the
                    ' handler.
                    Dim up3 As String = Right(txt1e, txt1e.Length - 10)
                    Dim trans3 As Transaction = dbase.TransactionManager.StartTransaction()
                    Using trans3


                        ' These defaults remain if a settings circle's xdata has fewer than 4
                        ' entries. Only varVr, position 3, is tested.
                        Dim var2 As String = "Kanal_" & up3
                        Dim var3 As String = "Mjesoviti"
                        Dim varVr As String = "0"


                        Dim acObjIdColl2 As ObjectIdCollection = New ObjectIdCollection()
                        Dim values(1) As TypedValue
                        ' Selects every circle that carries xdata under "ESScad_KANAL_POSTAVKE_"
                        ' followed by the pipe's run number.
                        values.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                        values.SetValue(New TypedValue(1001, "ESScad_KANAL_POSTAVKE_" & up3), 1)

                        Dim filter54 As SelectionFilter = New SelectionFilter(values)
                        Dim ed5 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                        Dim psr1 As PromptSelectionResult
                        psr1 = ed5.SelectAll(filter54)
                        ' If the run has no settings circle, the rotation check is skipped and the
                        ' pipe is accepted.
                        If psr1.Status = PromptStatus.OK Then
                            Dim sset1 As SelectionSet = psr1.Value
                            acObjIdColl2 = New ObjectIdCollection(sset1.GetObjectIds)


                            ' Every settings circle of the run is checked, and any single one with
                            ' position 3 equal to "1" refuses the pipe.
                            For Each acObjId2 As Object In acObjIdColl2
                                Dim myEntity4 As Entity = trans3.GetObject(acObjId2, OpenMode.ForRead)
                                Dim kk As Integer = 0


                                Dim data1 As ResultBuffer = myEntity4.GetXDataForApplication("ESScad_KANAL_POSTAVKE_" & up3)
                                ' A selected circle lacking the xdata it was selected by ends the
                                ' command, and the transaction is disposed unsaved.
                                If data1 Is Nothing Then
                                    trans3.Dispose()
                                    Exit Function
                                End If

                                For Each tv As TypedValue In data1
                                    If kk = 1 Then
                                        var2 = tv.Value.ToString
                                    End If
                                    If kk = 2 Then
                                        var3 = tv.Value.ToString
                                    End If
                                    If kk = 3 Then
                                        varVr = tv.Value.ToString
                                    End If
                                    kk += 1
                                Next
                                If varVr = "1" Then
                                    MsgBox("Nije moguće prespojiti zaokrenuti kanal", vbOKOnly, "ElneVo")
                                    ' The commit closes this read-only transaction. The GoTo then
                                    ' leaves the Using block, which disposes trans3 before the
                                    ' pipe prompt appears again.
                                    trans3.Commit()
                                    GoTo Re_1
                                End If

                            Next


                        End If
                        trans3.Commit()
                    End Using


                Else
                    GoTo Re_1
                End If

            ' Cancelling the prompt, or any status other than OK, ends the command with nothing
            ' changed.
            Case PromptStatus.Cancel

                Exit Function

            Case PromptStatus.Error

                Exit Function

            Case Else

                Exit Function

        End Select
' Re-entered when the picked block's kind is not "REVIZIJSKO OKNO"; the pipe pick is kept and not
' repeated.
Re_2:
        Dim opt2 As New PromptEntityOptions(vbLf & "Oznacite okno na koje se želite spojiti:")
        Dim ed2 As Editor = doc.Editor
        opt2.SetRejectMessage("Niste oznacili dobar objekat:" + vbCrLf)
        Dim prest1 As Object
        ' Exact class match again, so only block references are accepted.
        opt2.AddAllowedClass(GetType(BlockReference), True)

        prest1 = ed2.GetEntity(opt2)

        Select Case prest1.status
            Case PromptStatus.OK
                Dim trans2 As Transaction = dbase.TransactionManager.StartTransaction()
                Dim myEntity4 As Entity
                Using trans2
                    ' The layer is kept for the same-layer check and for the manhole's run number.
                    ' The insertion point becomes the connection point handed to the redraw calls.
                    myEntity4 = prest1.objectid.getobject(OpenMode.ForWrite)
                    txt1a = myEntity4.Layer
                    If TypeOf (myEntity4) Is BlockReference Then
                        Dim create1 As BlockReference = CType(myEntity4, BlockReference)
                        tocka_okna = create1.Position
                    End If



                    If TypeOf (myEntity4) Is BlockReference Then
                        Dim tbl2 As RegAppTable = trans2.GetObject(dbase.RegAppTableId, OpenMode.ForRead)
                        If tbl2.Has("ESScad") = False Then
                            tbl2.UpgradeOpen()
                            Dim record4 As New RegAppTableRecord
                            record4.Name = "ESScad"
                            tbl2.Add(record4)
                            trans2.AddNewlyCreatedDBObject(record4, True)
                        End If
                        Dim kk As Integer = 0
                        ' Same position mapping and same "0" fallback as the pipe read. These
                        ' values replace the pipe's in the shared variables, which is why the pipe
                        ' snapshot was taken first. A block without "ESScad" xdata ends the
                        ' command without a message.
                        Dim data As ResultBuffer = myEntity4.GetXDataForApplication("ESScad")
                        If data Is Nothing Then
                            tbl2.Dispose()
                            trans2.Dispose()
                            Exit Function
                        End If

                        For Each tv As TypedValue In data
                            If kk = 1 Then
                                up1a = tv.Value.ToString
                            End If
                            If kk = 2 Then
                                vrsta1 = tv.Value.ToString
                            End If
                            If kk = 3 Then
                                duz1 = tv.Value.ToString
                            End If
                            If kk = 4 Then
                                zr1 = tv.Value.ToString
                            End If
                            If kk = 5 Then
                                kota_ulaz1 = tv.Value.ToString
                            End If
                            If kk = 6 Then
                                kota_izlaz1 = tv.Value.ToString
                            End If
                            If kk = 7 Then
                                pad1 = tv.Value.ToString
                            End If
                            If kk = 8 Then
                                materijal1 = tv.Value.ToString
                            End If
                            If kk = 9 Then
                                visina1 = tv.Value.ToString
                            End If
                            If kk = 10 Then
                                sirina1 = tv.Value.ToString
                            End If
                            If kk = 11 Then
                                promjer1 = tv.Value.ToString
                            End If
                            If kk = 12 Then
                                povrsina1 = tv.Value.ToString
                            End If
                            If kk = 13 Then
                                duz_prihv1 = tv.Value.ToString
                            End If
                            If kk = 14 Then
                                zr_prihv1 = tv.Value.ToString
                            End If
                            If kk = 15 Then
                                kota_ulaz_prihv1 = tv.Value.ToString
                            End If
                            If kk = 16 Then
                                visina_prihv1 = tv.Value.ToString
                            End If
                            If kk = 17 Then
                                sirina_prihv1 = tv.Value.ToString
                            End If
                            If kk = 18 Then
                                promjer_prihv1 = tv.Value.ToString
                            End If
                            If kk = 19 Then
                                material_prihv1 = tv.Value.ToString
                            End If
                            If kk = 20 Then
                                vrsta2 = tv.Value.ToString
                            End If
                            If kk = 21 Then
                                duz2 = tv.Value.ToString
                            End If
                            If kk = 22 Then
                                zr2 = tv.Value.ToString
                            End If
                            If kk = 23 Then
                                kota_ulaz2 = tv.Value.ToString
                            End If
                            If kk = 24 Then
                                kota_izlaz2 = tv.Value.ToString
                            End If
                            If kk = 25 Then
                                pad2 = tv.Value.ToString
                            End If
                            If kk = 26 Then
                                materijal2 = tv.Value.ToString
                            End If
                            If kk = 27 Then
                                visina2 = tv.Value.ToString
                            End If
                            If kk = 28 Then
                                sirina2 = tv.Value.ToString
                            End If
                            If kk = 29 Then
                                promjer2 = tv.Value.ToString
                            End If
                            If kk = 30 Then
                                povrsina2 = tv.Value.ToString
                            End If
                            kk += 1
                        Next
                        ' The separator normalization is repeated for the manhole's values, with
                        ' the same fields left out.
                        Dim mm = 0.6
                        If Mid(mm.ToString, 2, 1) = "." Then
                            vrsta1 = vrsta1.Replace(",", ".")
                            duz1 = duz1.Replace(",", ".")
                            zr1 = zr1.Replace(",", ".")
                            kota_ulaz1 = kota_ulaz1.Replace(",", ".")
                            kota_izlaz1 = kota_izlaz1.Replace(",", ".")
                            pad1 = pad1.Replace(",", ".")
                            materijal1 = materijal1.Replace(",", ".")
                            visina1 = visina1.Replace(",", ".")
                            sirina1 = sirina1.Replace(",", ".")
                            promjer1 = promjer1.Replace(",", ".")
                            povrsina1 = povrsina1.Replace(",", ".")
                            duz_prihv1 = duz_prihv1.Replace(",", ".")
                            zr_prihv1 = zr_prihv1.Replace(",", ".")
                            kota_ulaz_prihv1 = kota_ulaz_prihv1.Replace(",", ".")
                            visina_prihv1 = visina_prihv1.Replace(",", ".")
                            sirina_prihv1 = sirina_prihv1.Replace(",", ".")
                            promjer_prihv1 = promjer_prihv1.Replace(",", ".")
                            material_prihv1 = material_prihv1.Replace(",", ".")
                            vrsta2 = vrsta2.Replace(",", ".")
                            duz2 = duz2.Replace(",", ".")
                            zr2 = zr2.Replace(",", ".")
                            kota_ulaz2 = kota_ulaz2.Replace(",", ".")
                            kota_izlaz2 = kota_izlaz2.Replace(",", ".")
                            pad2 = pad2.Replace(",", ".")
                            materijal2 = materijal2.Replace(",", ".")
                            visina2 = visina2.Replace(",", ".")
                            sirina2 = sirina2.Replace(",", ".")
                            promjer2 = promjer2.Replace(",", ".")
                            povrsina2 = povrsina2.Replace(",", ".")
                        End If
                        If Mid(mm.ToString, 2, 1) = "," Then
                            vrsta1 = vrsta1.Replace(".", ",")
                            duz1 = duz1.Replace(".", ",")
                            zr1 = zr1.Replace(".", ",")
                            kota_ulaz1 = kota_ulaz1.Replace(".", ",")
                            kota_izlaz1 = kota_izlaz1.Replace(".", ",")
                            pad1 = pad1.Replace(".", ",")
                            materijal1 = materijal1.Replace(".", ",")
                            visina1 = visina1.Replace(".", ",")
                            sirina1 = sirina1.Replace(".", ",")
                            promjer1 = promjer1.Replace(".", ",")
                            povrsina1 = povrsina1.Replace(".", ",")
                            duz_prihv1 = duz_prihv1.Replace(".", ",")
                            zr_prihv1 = zr_prihv1.Replace(".", ",")
                            kota_ulaz_prihv1 = kota_ulaz_prihv1.Replace(".", ",")
                            visina_prihv1 = visina_prihv1.Replace(".", ",")
                            sirina_prihv1 = sirina_prihv1.Replace(".", ",")
                            promjer_prihv1 = promjer_prihv1.Replace(".", ",")
                            material_prihv1 = material_prihv1.Replace(".", ",")
                            vrsta2 = vrsta2.Replace(".", ",")
                            duz2 = duz2.Replace(".", ",")
                            zr2 = zr2.Replace(".", ",")
                            kota_ulaz2 = kota_ulaz2.Replace(".", ",")
                            kota_izlaz2 = kota_izlaz2.Replace(".", ",")
                            pad2 = pad2.Replace(".", ",")
                            materijal2 = materijal2.Replace(".", ",")
                            visina2 = visina2.Replace(".", ",")
                            sirina2 = sirina2.Replace(".", ",")
                            promjer2 = promjer2.Replace(".", ",")
                            povrsina2 = povrsina2.Replace(".", ",")
                        End If
                        tbl2.Dispose()
                        trans2.Commit()
                        trans2.Dispose()
                    End If

                End Using


                ' Snapshot of the manhole's values. up1a_drugo is the value looked up in both
                ' runs' member lists, and materijal1 keeps the manhole's position 8 until brojka1
                ' is taken from it.
                up1a_drugo = up1a
                vrsta1_drugo = vrsta1
                duz1_drugo = duz1
                zr1_drugo = zr1
                kota_ulaz1_drugo = kota_ulaz1
                kota_izlaz1_drugo = kota_izlaz1
                pad1_drugo = pad1
                materijal1_drugo = materijal1
                visina1_drugo = visina1
                sirina1_drugo = sirina1
                promjer1_drugo = promjer1
                povrsina1_drugo = povrsina1
                duz_prihv1_drugo = duz_prihv1
                zr_prihv1_drugo = zr_prihv1
                kota_ulaz_prihv1_drugo = kota_ulaz_prihv1
                visina_prihv1_drugo = visina_prihv1
                sirina_prihv1_drugo = sirina_prihv1
                promjer_prihv1_drugo = promjer_prihv1
                material_prihv1_drugo = material_prihv1
                vrsta2_drugo = vrsta2
                duz2_drugo = duz2
                zr2_drugo = zr2
                kota_ulaz2_drugo = kota_ulaz2
                kota_izlaz2_drugo = kota_izlaz2
                pad2_drugo = pad2
                materijal2_drugo = materijal2
                visina2_drugo = visina2
                sirina2_drugo = sirina2
                promjer2_drugo = promjer2
                povrsina2_drugo = povrsina2

                ' Only a block of kind "REVIZIJSKO OKNO" moves on. Other blocks loop back to the
                ' manhole prompt silently.
                If vrsta1 = "REVIZIJSKO OKNO" Then
                    GoTo Re_21
                Else
                    GoTo Re_2
                End If


            Case PromptStatus.Cancel

                Exit Function

            Case PromptStatus.Error

                Exit Function

            Case Else

                Exit Function

        End Select


Re_21:
        ' A manhole on exactly the pipe's layer belongs to the pipe's run, so the reconnection is
        ' refused and the command ends.
        If txt1a = txt1e Then
            MsgBox("Nije moguće prespojiti na okno u istom kanalu", vbOKOnly, "ElneVo")
            Exit Function
        End If


        ' The pipe's run number, cut from its layer name the same way as before the rotation
        ' check.
        Dim up2 As String = Right(txt1e.ToString, txt1e.ToString.Length - 10)

        Dim trans5 As Transaction = dbase.TransactionManager.StartTransaction()

        Using trans5
            Dim acObjIdColl As ObjectIdCollection = New ObjectIdCollection()
            Dim values(1) As TypedValue
            values.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            ' Run circles use "ESScad_KANAL" followed directly by the run number, with no
            ' underscore. The settings circles use "ESScad_KANAL_POSTAVKE_" instead.
            values.SetValue(New TypedValue(1001, "ESScad_KANAL" & up2), 1)

            Dim filter53 As SelectionFilter = New SelectionFilter(values)
            Dim ed4 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim psr As PromptSelectionResult
            psr = ed4.SelectAll(filter53)
            ' If the pipe's run has no run circle, rez5 stays empty and the same-run check below
            ' is skipped.
            If psr.Status = PromptStatus.OK Then
                Dim sset As SelectionSet = psr.Value
                acObjIdColl = New ObjectIdCollection(sset.GetObjectIds)
                ' Each matching circle overwrites up1a, so with several circles only the last one
                ' enumerated supplies rez5. vrsta1 is overwritten here too but is not read again.
                For Each acObjId1 As Object In acObjIdColl
                    Dim myEntity5 As Entity = trans5.GetObject(acObjId1, OpenMode.ForWrite)
                    Dim kk As Integer = 0
                    Dim data As ResultBuffer = myEntity5.GetXDataForApplication("ESScad_KANAL" & up2)
                    ' A circle without the expected xdata ends the command, and this transaction
                    ' is disposed unsaved.
                    If data Is Nothing Then
                        trans5.Dispose()
                        Exit Function
                    End If

                    For Each tv As TypedValue In data
                        If kk = 1 Then
                            up1a = tv.Value.ToString
                        End If
                        If kk = 2 Then
                            vrsta1 = tv.Value.ToString
                        End If

                        kk += 1
                    Next


                Next
                rez5 = up1a
                Dim b As String = rez5
                ' Position 1 of the run circle is a semicolon-separated list, and its first entry
                ' is compared with the manhole's position-1 value. For rez5 = "7;9;12" and a
                ' manhole value of "7", the two match and the connection is refused.
                Dim vars = b.Split(";")
                If vars(0) = up1a_drugo Then
                    MsgBox("Nije moguće spojiti na okno istog kanala", vbOKOnly, "ElneVo")
                    trans5.Commit()
                    trans5.Dispose()
                    Exit Function
                End If
            End If
            trans5.Commit()
            trans5.Dispose()
        End Using

        ' The manhole's run number, cut from its layer name after the first 10 characters.
        Dim up1 As String = Right(txt1a.ToString, txt1a.ToString.Length - 10)

        Dim trans1 As Transaction = dbase.TransactionManager.StartTransaction()
        Using trans1
            Dim acObjIdColl1 As ObjectIdCollection = New ObjectIdCollection()
            Dim values(1) As TypedValue
            values.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            values.SetValue(New TypedValue(1001, "ESScad_KANAL" & up1), 1)

            Dim filter51 As SelectionFilter = New SelectionFilter(values)
            Dim ed3 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim psr2 As PromptSelectionResult
            psr2 = ed3.SelectAll(filter51)
            ' If the manhole's run has no run circle, the transaction is committed and the command
            ' ends with nothing redrawn.
            If psr2.Status = PromptStatus.OK Then
                Dim sset2 As SelectionSet = psr2.Value


                acObjIdColl1 = New ObjectIdCollection(sset2.GetObjectIds)
                ' As with the pipe's run, the last circle enumerated supplies up1a and therefore
                ' txt1b.
                For Each acObjId1 As Object In acObjIdColl1
                    Dim myEntity2 As Entity = trans1.GetObject(acObjId1, OpenMode.ForWrite)
                    Dim kk As Integer = 0
                    Dim data As ResultBuffer = myEntity2.GetXDataForApplication("ESScad_KANAL" & up1)
                    If data Is Nothing Then
                        trans1.Dispose()
                        Exit Function
                    End If

                    For Each tv As TypedValue In data
                        If kk = 1 Then
                            up1a = tv.Value.ToString
                        End If
                        If kk = 2 Then
                            vrsta1 = tv.Value.ToString
                        End If
                        kk += 1
                    Next

                Next
                txt1b = up1a
                ' materijal1 still holds the manhole's position 8, because the run-circle reads
                ' change only up1a and vrsta1. brojka1 is passed as is to both redraw calls.
                Dim brojka1 As String = materijal1
                Dim b As String = txt1b
                Dim vars = b.Split(";")
                ' Tests whether the manhole is the last entry of its own run's list. For txt1b =
                ' "3;5;8" the last entry is "8", so a manhole whose position-1 value is "8" takes
                ' this branch.
                If vars(UBound(vars)) = up1a_drugo Then


                    ' brisi_uzduzni_profil is called for both runs and OBRISI_POSTAVKE_UZDUZNOG_J
                    ' for the pipe's run. Then crtanje_i_farbanje_cijevi_za_rekonekt receives both
                    ' member lists, both run numbers, the pipe's position-1 value and the
                    ' connection point. These calls run while trans1 is still open, and trans1 is
                    ' committed only after they and the erase below have finished.
                    brisi_uzduzni_profil(up1)
                    brisi_uzduzni_profil(up2)
                    Call OBRISI_POSTAVKE_UZDUZNOG_J(up2)

                    crtanje_i_farbanje_cijevi_za_rekonekt(rez5, up1a_prvo, brojka1, up2, up1, tocka_okna, txt1b)

                    ' Erases every circle carrying the pipe run's settings xdata. After this, a
                    ' rotation check on that run number finds no settings circle and lets the pipe
                    ' through.
                    Dim trans3 As Transaction = dbase.TransactionManager.StartTransaction()
                    Using trans3
                        Dim acObjIdColl2 As ObjectIdCollection = New ObjectIdCollection()
                        Dim values1(1) As TypedValue
                        values1.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                        values1.SetValue(New TypedValue(1001, "ESScad_KANAL_POSTAVKE_" & up2), 1)

                        Dim filter52 As SelectionFilter = New SelectionFilter(values1)
                        Dim ed41 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                        Dim psr21 As PromptSelectionResult
                        psr21 = ed41.SelectAll(filter52)
                        If psr21.Status = PromptStatus.OK Then
                            Dim sset21 As SelectionSet = psr21.Value
                            acObjIdColl2 = New ObjectIdCollection(sset21.GetObjectIds)
                            For Each acObjId2 As Object In acObjIdColl2
                                Dim myEntity6 As Entity = trans3.GetObject(acObjId2, OpenMode.ForWrite)
                                myEntity6.Erase()


                            Next
                        End If
                        trans3.Commit()
                    End Using


                    ' Ending here keeps the renumbering path below for manholes that are not last
                    ' in their run.
                    trans1.Commit()
                    trans1.Dispose()
                    Exit Function
                End If
                ' Finds where the pipe's position-1 value sits in the pipe run's list; the last
                ' match wins, and no match leaves 0. For rez5 = "4;6;9", the value "6" gives 1,
                ' "9" gives 2, and a value not in the list gives 0.
                Dim c As String = rez5
                Dim vars1 = c.Split(";")
                Dim oznaka1 As Integer = 0
                Dim mm As Integer
                Dim ll As Integer = UBound(vars1)
                For mm = 0 To ll
                    If vars1(mm) = up1a_prvo Then
                        oznaka1 = mm
                    End If

                Next
                ' Only index 1 keeps the pipe's run number. Index 0, 2 or higher gets a fresh
                ' number from nadi_broj_s2_i_napravi_krug_za_njega, and the run layer plus its
                ' three "_T_" sublayers are created under that number before anything is redrawn.
                If oznaka1 = 1 Then
                    vel_broj = up2
                Else
                    vel_broj = nadi_broj_s2_i_napravi_krug_za_njega()
                    kreiraj_lejer_rekonekt("ESS_KANAL_" & vel_broj, vel_broj)
                    kreiraj_lejer("ESS_KANAL_" & vel_broj & "_T_CIJEVI")
                    kreiraj_lejer("ESS_KANAL_" & vel_broj & "_T_RO")
                    kreiraj_lejer("ESS_KANAL_" & vel_broj & "_T_RO1")
                End If


                ' promjeni_podatke_ro_rekonekt_1 receives the manhole's position-1 value and the
                ' target run number. This branch itself calls brisi_uzduzni_profil only for the
                ' pipe's run and erases no settings circles, unlike the branch above.
                promjeni_podatke_ro_rekonekt_1(up1a_drugo, vel_broj)

                brisi_uzduzni_profil(up2)
                ' crtanje_i_farbanje_cijevi_za_rekonekt1 receives the same arguments as the other
                ' redraw call, plus vel_broj and the manhole's position-1 value. trans1 stays open
                ' until it returns.
                crtanje_i_farbanje_cijevi_za_rekonekt1(rez5, up1a_prvo, brojka1, up2, up1, tocka_okna, txt1b, vel_broj, up1a_drugo)
                trans1.Commit()
                trans1.Dispose()
                Exit Function
            End If
            ' Reached only when the manhole's run has no run circle, so nothing is redrawn.
            trans1.Commit()
            trans1.Dispose()
        End Using

        ' Keeps a normal finish from falling through into the error handler.
        Exit Function
Greska_rekonekt:
        ' Shows the text of the error that caused the jump and ends. The function is declared
        ' without a return type and assigns no result, so every caller receives Nothing.
        MsgBox(Err.Description, vbOKOnly, "ElneVo")
    End Function

End Module
