' Provides two unrelated helpers that share no state and can be called in any order. The first
' scans circle entities in the active AutoCAD drawing and finds, in a semicolon-separated list
' stored in their extended data, the entry just before a given value. The second rounds a required
' dimension up to the next size in a fixed table chosen by a material string and an "OD"/"ID"
' selector. Both return strings and signal no result with a sentinel: "0ESScad0" for the first and
' "0" for the second.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Partial Module Module1_h

    ''' <summary>
    ''' Returns the list entry just before oib_m_poslje, taken from the extended data of circles
    ''' registered under "ESScad_KANAL" &amp; broj_s. For example, stored text "A;B;C" with
    ''' oib_m_poslje "C" yields "B". If the value is first in a list, or absent, that circle adds
    ''' nothing.
    ''' </summary>
    Function oib_cijevi_prije(ByVal oib_m_poslje As String, ByVal broj_s As String) As String
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' Sentinel returned when no circle supplies a preceding entry.
        Dim oib_cijevi2 As String = "0ESScad0"
        ' The document lock lets the drawing be read safely even when the call does not come from
        ' a command running in that document.
        Using docLock As DocumentLock = doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim objectIdCollection = New ObjectIdCollection()
                Dim filterType(1) As TypedValue
                ' DxfCode.Start limits the selection to circle entities, and the second filter
                ' entry keeps only those that carry extended data for the channel application
                ' name.
                filterType.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
                filterType.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & broj_s), 1)
                Dim selectionFilter As New SelectionFilter(filterType)
                Dim editor As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                ' SelectAll searches the whole drawing without asking the user; if nothing
                ' matches, the status is not OK and the sentinel is returned.
                Dim selectionResult As PromptSelectionResult = editor.SelectAll(selectionFilter)

                If selectionResult.Status = PromptStatus.OK Then
                    Dim selectionSet As SelectionSet = selectionResult.Value

                    objectIdCollection = New ObjectIdCollection(selectionSet.GetObjectIds)
                    Dim oib_cijevi As String = ""
                    For Each obid As ObjectId In objectIdCollection
                        ' Entities are opened read-only, so the transaction changes nothing in the
                        ' drawing.
                        Dim ent As Entity = tr.GetObject(obid, OpenMode.ForRead)
                        Dim i As Integer = 0
                        ' The application name must match the one used in the selection filter, or
                        ' the lookup returns nothing.
                        Dim rb As ResultBuffer = ent.GetXDataForApplication("ESScad_KANAL" & broj_s)
                        ' A circle without this data ends the whole search at once and returns the
                        ' sentinel, even if an earlier circle already produced a match.
                        If rb Is Nothing Then
                            tr.Dispose()
                            Return oib_cijevi2
                        End If
                        Dim rbItem As TypedValue
                        For Each rbItem In rb
                            ' Only the second item in the buffer is used, since the first is the
                            ' registered application name; if there is more than one later item,
                            ' the last one overwrites.
                            If i = 1 Then oib_cijevi = rbItem.Value.ToString
                            i += 1
                        Next
                        ' An empty string splits into one empty element, so it produces a match
                        ' only when oib_m_poslje is also empty, and even then never at index 0.
                        Dim oibovi_c() As String = oib_cijevi.Split(";"c)
                        For k As Integer = 0 To UBound(oibovi_c)
                            ' Index 0 is skipped so that k - 1 never goes below zero; the
                            ' non-short-circuit And is harmless because the index is read only
                            ' when the condition holds. Each later match, in this list or a later
                            ' circle, replaces the earlier one.
                            If k <> 0 And oibovi_c(k) = oib_m_poslje Then oib_cijevi2 = oibovi_c(k - 1)
                        Next
                    Next
                End If
            End Using
        End Using
        ' Reached after every selected circle has been checked, or when the selection found
        ' nothing.
        Return oib_cijevi2
    End Function
    ''' <summary>
    ''' Rounds minimalni_profil up to the smallest listed size that is at least as large, using the
    ''' table for the material and for dn_id "OD" or "ID". Matching is exact and case-sensitive, and
    ''' any value with no table entry gives "0".
    ''' </summary>
    Function odaberi_profil_prvi_put(ByVal minimalni_profil As Double, ByVal materijal_cijevi As String, ByVal dn_id As String) As String
        ' "PE-HD KOR" has one table here and a different table under "ID", so the same material
        ' can return different sizes.
        If dn_id = "OD" Then
            ' Any other material under "OD", including "PP KOR" or "PVC", returns "0" at once.
            If materijal_cijevi = "PE-HD KOR" Or materijal_cijevi = "PP" Or materijal_cijevi = "PE" Or materijal_cijevi = "PEHD" Then
                If materijal_cijevi = "PE-HD KOR" Then
                    ' Checks run in ascending order, so the first bound not below the value wins:
                    ' 170 gives "200" and 160 gives "160". Values above 1200 fall through to the
                    ' final "0".
                    If minimalni_profil <= 160 Then Return "160"
                    If minimalni_profil <= 200 Then Return "200"
                    If minimalni_profil <= 250 Then Return "250"
                    If minimalni_profil <= 315 Then Return "315"
                    If minimalni_profil <= 400 Then Return "400"
                    If minimalni_profil <= 500 Then Return "500"
                    If minimalni_profil <= 630 Then Return "630"
                    If minimalni_profil <= 800 Then Return "800"
                    If minimalni_profil <= 1000 Then Return "1000"
                    If minimalni_profil <= 1200 Then Return "1200"
                End If
                If materijal_cijevi = "PP" Then
                    ' This table stops at 500; a PP value of 600 falls out of the "OD" block,
                    ' fails the "ID" test and ends at the final "0".
                    If minimalni_profil <= 160 Then Return "160"
                    If minimalni_profil <= 200 Then Return "200"
                    If minimalni_profil <= 250 Then Return "250"
                    If minimalni_profil <= 315 Then Return "315"
                    If minimalni_profil <= 400 Then Return "400"
                    If minimalni_profil <= 500 Then Return "500"

                End If
                If materijal_cijevi = "PE" Or materijal_cijevi = "PEHD" Then
                    ' Zero or negative inputs pass the first check and give the smallest size
                    ' "40". For example, 95 passes every bound up to 90 and returns "110".
                    If minimalni_profil <= 40 Then Return "40"
                    If minimalni_profil <= 50 Then Return "50"
                    If minimalni_profil <= 63 Then Return "63"
                    If minimalni_profil <= 75 Then Return "75"
                    If minimalni_profil <= 90 Then Return "90"
                    If minimalni_profil <= 110 Then Return "110"
                    If minimalni_profil <= 125 Then Return "125"
                    If minimalni_profil <= 140 Then Return "140"
                    If minimalni_profil <= 160 Then Return "160"
                    If minimalni_profil <= 180 Then Return "180"
                    If minimalni_profil <= 225 Then Return "225"
                    If minimalni_profil <= 250 Then Return "250"
                    If minimalni_profil <= 280 Then Return "280"
                    If minimalni_profil <= 315 Then Return "315"
                    If minimalni_profil <= 355 Then Return "355"
                    If minimalni_profil <= 400 Then Return "400"
                    If minimalni_profil <= 500 Then Return "500"
                    If minimalni_profil <= 560 Then Return "560"
                    If minimalni_profil <= 630 Then Return "630"
                End If
            Else
                ' An unknown material under "OD" is rejected here, before the "ID" branch is
                ' checked.
                Return "0"
            End If
        End If
        ' Checked separately from "OD"; since dn_id cannot equal both, at most one branch ever
        ' runs.
        If dn_id = "ID" Then
            ' "PP" and "PE" are not accepted under "ID"; only their "KOR" forms are.
            If materijal_cijevi = "PE-HD KOR" Or materijal_cijevi = "PP KOR" Or materijal_cijevi = "PE KOR" Or materijal_cijevi = "PVC" Or materijal_cijevi = "BC" Or materijal_cijevi = "GRP" Then
                If materijal_cijevi = "GRP" Then
                    ' The largest table: sizes rise unevenly, such as 800, 860, 900, 960, so 850
                    ' returns "860". Values above 3600 return "0".
                    If minimalni_profil <= 150 Then Return "150"
                    If minimalni_profil <= 200 Then Return "200"
                    If minimalni_profil <= 250 Then Return "250"
                    If minimalni_profil <= 300 Then Return "300"
                    If minimalni_profil <= 350 Then Return "350"
                    If minimalni_profil <= 400 Then Return "400"
                    If minimalni_profil <= 450 Then Return "450"
                    If minimalni_profil <= 500 Then Return "500"
                    If minimalni_profil <= 550 Then Return "550"
                    If minimalni_profil <= 600 Then Return "600"
                    If minimalni_profil <= 650 Then Return "650"
                    If minimalni_profil <= 700 Then Return "700"
                    If minimalni_profil <= 750 Then Return "750"
                    If minimalni_profil <= 800 Then Return "800"
                    If minimalni_profil <= 860 Then Return "860"
                    If minimalni_profil <= 900 Then Return "900"
                    If minimalni_profil <= 960 Then Return "960"
                    If minimalni_profil <= 1000 Then Return "1000"
                    If minimalni_profil <= 1100 Then Return "1100"
                    If minimalni_profil <= 1200 Then Return "1200"
                    If minimalni_profil <= 1280 Then Return "1280"
                    If minimalni_profil <= 1350 Then Return "1350"
                    If minimalni_profil <= 1400 Then Return "1400"
                    If minimalni_profil <= 1500 Then Return "1500"
                    If minimalni_profil <= 1535 Then Return "1535"
                    If minimalni_profil <= 1600 Then Return "1600"
                    If minimalni_profil <= 1720 Then Return "1720"
                    If minimalni_profil <= 1800 Then Return "1800"
                    If minimalni_profil <= 1940 Then Return "1940"
                    If minimalni_profil <= 2000 Then Return "2000"
                    If minimalni_profil <= 2160 Then Return "2160"
                    If minimalni_profil <= 2200 Then Return "2200"
                    If minimalni_profil <= 2400 Then Return "2400"
                    If minimalni_profil <= 2555 Then Return "2555"
                    If minimalni_profil <= 3000 Then Return "3000"
                    If minimalni_profil <= 3270 Then Return "3270"
                    If minimalni_profil <= 3600 Then Return "3600"
                End If
                If materijal_cijevi = "PE-HD KOR" Then
                    ' Only three sizes exist here, so 310 returns "400" and anything above 400
                    ' returns "0".
                    If minimalni_profil <= 250 Then Return "250"
                    If minimalni_profil <= 300 Then Return "300"
                    If minimalni_profil <= 400 Then Return "400"
                End If
                If materijal_cijevi = "PP KOR" Or materijal_cijevi = "PE KOR" Then
                    ' "PP KOR" and "PE KOR" share one table, from 200 up to 1000.
                    If minimalni_profil <= 200 Then Return "200"
                    If minimalni_profil <= 250 Then Return "250"
                    If minimalni_profil <= 300 Then Return "300"
                    If minimalni_profil <= 400 Then Return "400"
                    If minimalni_profil <= 500 Then Return "500"
                    If minimalni_profil <= 600 Then Return "600"
                    If minimalni_profil <= 800 Then Return "800"
                    If minimalni_profil <= 1000 Then Return "1000"
                End If
                If materijal_cijevi = "PVC" Then
                    ' The PVC table runs from 100 to 500; 110 returns "125".
                    If minimalni_profil <= 100 Then Return "100"
                    If minimalni_profil <= 125 Then Return "125"
                    If minimalni_profil <= 150 Then Return "150"
                    If minimalni_profil <= 200 Then Return "200"
                    If minimalni_profil <= 250 Then Return "250"
                    If minimalni_profil <= 300 Then Return "300"
                    If minimalni_profil <= 400 Then Return "400"
                    If minimalni_profil <= 500 Then Return "500"

                End If
                If materijal_cijevi = "BC" Then

                    ' The BC table has no size below 300, so any smaller value, including zero,
                    ' returns "300".
                    If minimalni_profil <= 300 Then Return "300"
                    If minimalni_profil <= 400 Then Return "400"
                    If minimalni_profil <= 500 Then Return "500"
                    If minimalni_profil <= 600 Then Return "600"
                    If minimalni_profil <= 800 Then Return "800"
                    If minimalni_profil <= 1000 Then Return "1000"
                    If minimalni_profil <= 1200 Then Return "1200"
                    If minimalni_profil <= 1400 Then Return "1400"
                End If
            Else
                ' Rejects unlisted materials under "ID" in the same way as the "OD" branch.
                Return "0"
            End If
        End If
        ' Reached when dn_id is neither "OD" nor "ID" or the value exceeds its table. A NaN input
        ' also ends here, because every comparison with NaN is false.
        Return "0"
    End Function

End Module
