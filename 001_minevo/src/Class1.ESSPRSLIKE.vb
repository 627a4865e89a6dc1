' Runs the ESSPRSLIKE command. It reads a request from the USERS1 and USERS2 system variables,
' clears all five USERS variables, and acts only when USERS1 holds ELNEVO. For each channel named
' in USERS2 that also appears in the first column of mypalleteWD.ListView1, it selects the
' ESSO_POINTER block references that sit on that channel's layer and carry that channel's _N
' xdata, then reads values out of that xdata. For each reference it stores the position in
' vrati_tocku_uzduzni and the channel number in c_uzduznog_br_kanala, then calls
' brisi_desni_dio_uzduznog followed by farbaj_uzduzni. A single name and a comma-separated list of
' names take two branches that share the same per-channel body.
Imports System
Imports System.Data.OleDb
Imports Teigha
Imports Bricscad
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.DatabaseServices
Imports Teigha.Colors
Imports Teigha.Runtime
Imports System.IO.Ports
Imports System.Math

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.ComponentModel

Imports System.Management

Partial Public Class Class1

    <Teigha.Runtime.CommandMethod("ESSPRSLIKE")>
    Public Shared Sub ESSPRSLIKE()
        ' Any statement that throws stops the command. The error is written to the command line
        ' and focus is given back to the main window.
        On Error GoTo greska_redraw
        ' USERS1 carries the request tag and USERS2 carries one channel name or a comma-separated
        ' list. Both are captured here, before they are cleared below.
        Dim oznaka_zahtjeva = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS1")
        Dim nazivi_kanala = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS2")
        Dim many3 = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS3")
        Dim many4 = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS4")
        Dim many5 = Bricscad.ApplicationServices.Application.GetSystemVariable("USERS5")

        ' Clearing right after reading means each request is consumed once. Running the command
        ' again without rewriting USERS1 finds an empty tag, does no work and only returns focus.
        Bricscad.ApplicationServices.Application.SetSystemVariable("USERS1", "")
        Bricscad.ApplicationServices.Application.SetSystemVariable("USERS2", "")
        Bricscad.ApplicationServices.Application.SetSystemVariable("USERS3", "")
        Bricscad.ApplicationServices.Application.SetSystemVariable("USERS4", "")
        Bricscad.ApplicationServices.Application.SetSystemVariable("USERS5", "")

        ' Any other tag, including an empty one, skips all drawing work.
        If oznaka_zahtjeva.ToString = "ELNEVO" Then
            Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Dim db As Teigha.DatabaseServices.Database = doc.Database
            'PARSIRANJE KANALA
            Dim b As Integer
            Dim naziv_kanala As String

            ' InStr returns 0 when there is no comma, so the whole USERS2 text is treated as one
            ' name. For example, "12" takes this branch and "12,14" takes the split branch.
            If InStr(1, nazivi_kanala.ToString, ",") = 0 Then
                ' A channel is processed only when its name equals the text in column 0 of a list
                ' item. A name missing from the list is ignored without any message, and a name
                ' listed twice is processed twice.
                For b = 0 To mypalleteWD.ListView1.Items.Count - 1
                    If (nazivi_kanala.ToString = mypalleteWD.ListView1.Items(b).SubItems.Item(0).Text) Then
                        ' Both the layer and the xdata application name come from this value.
                        ' Channel "12" gives layer ESS_KANAL_12 and application ESS_KANAL_12_N.
                        naziv_kanala = "ESS_KANAL_" & mypalleteWD.ListView1.Items(b).SubItems.Item(0).Text
                        Using trans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()

                            Dim idColl As New Teigha.DatabaseServices.ObjectIdCollection()
                            ' An entity is selected only if it matches all three entries: group 2
                            ' (block name), group 1001 (xdata application) and group 8 (layer).
                            Dim filterType(2) As Teigha.DatabaseServices.TypedValue
                            filterType.SetValue(New Teigha.DatabaseServices.TypedValue(2, "ESSO_POINTER"), 0)
                            filterType.SetValue(New Teigha.DatabaseServices.TypedValue(1001, naziv_kanala & "_N"), 1)
                            filterType.SetValue(New Teigha.DatabaseServices.TypedValue(8, naziv_kanala), 2)
                            Dim filterList As New Bricscad.EditorInput.SelectionFilter(filterType)
                            Dim ed As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            ' SelectAll scans the whole drawing without prompting the user.
                            Dim selectRes As Bricscad.EditorInput.PromptSelectionResult = ed.SelectAll(filterList)
                            ' When nothing matches, the status is not OK, so this empty branch
                            ' runs and the transaction is committed with no work done for this
                            ' channel.
                            If selectRes.Status <> Bricscad.EditorInput.PromptStatus.OK Then
                            Else
                                Dim selectionSet As Bricscad.EditorInput.SelectionSet = selectRes.Value
                                idColl = New Teigha.DatabaseServices.ObjectIdCollection(selectionSet.GetObjectIds)
                                For Each id In idColl
                                    ' The entity is opened for read only. Assigning it to a
                                    ' BlockReference relies on the filter having matched inserts
                                    ' of the ESSO_POINTER block.
                                    Dim dbObject As Teigha.DatabaseServices.Entity = trans.GetObject(id, Teigha.DatabaseServices.OpenMode.ForRead)
                                    Dim bref As Teigha.DatabaseServices.BlockReference = dbObject

                                    ' These defaults stay in effect when the xdata is too short to
                                    ' reach the index that would overwrite them.
                                    Dim visina_sloja As String = "3"
                                    Dim boja_sloja As String = "0"
                                    Dim debljina_sloja As String = "0.1"
                                    Dim tip_sloja As String = "1"
                                    Dim naziv_sloja As String = "0"

                                    Dim lay_kanala As Integer = 8
                                    Dim brojac_xdata As Integer = 0
                                    Dim xdata As Teigha.DatabaseServices.ResultBuffer
                                    ' The buffer for one application starts with its 1001 name
                                    ' entry at index 0. The counter therefore maps by position: 1
                                    ' to boja_sloja, 2 to tip_sloja, 3 to debljina_sloja, 5 to
                                    ' visina_sloja and 6 to naziv_sloja, while index 4 and
                                    ' anything after 6 are ignored.
                                    xdata = dbObject.GetXDataForApplication(naziv_kanala & "_N")
                                    If xdata Is Nothing Then
                                        ' This jump leaves the For Each and the Using block. The
                                        ' transaction is disposed without Commit, the remaining
                                        ' references on this channel are skipped, and the loop
                                        ' goes on with the next list item.
                                        GoTo preskoci_kanal
                                    Else
                                        For Each tv As Teigha.DatabaseServices.TypedValue In xdata
                                            If brojac_xdata = 1 Then
                                                boja_sloja = tv.Value.ToString
                                            End If
                                            If brojac_xdata = 2 Then
                                                ' The value is converted to Double and then back
                                                ' into the String variable, so a non-numeric entry
                                                ' raises an error that goes to greska_redraw.
                                                tip_sloja = CDbl(tv.Value.ToString)
                                            End If
                                            If brojac_xdata = 3 Then
                                                debljina_sloja = tv.Value.ToString
                                                ' Turning 0.6 into text gives "0,6" or "0.6"
                                                ' depending on the current culture, so its second
                                                ' character shows the decimal separator. The
                                                ' thickness text is rewritten to use that separator;
                                                ' for example, "0.25" becomes "0,25" under a comma
                                                ' culture.
                                                Dim probni_broj As Double = 0.6
                                                If Mid(probni_broj, 2, 1) = "," Then debljina_sloja = debljina_sloja.Replace(".", ",")
                                                If Mid(probni_broj, 2, 1) = "." Then debljina_sloja = debljina_sloja.Replace(",", ".")
                                            End If

                                            If brojac_xdata = 5 Then
                                                ' Same Double round trip as tip_sloja, with the same
                                                ' error path for non-numeric text.
                                                visina_sloja = CDbl(tv.Value.ToString)
                                            End If
                                            If brojac_xdata = 6 Then
                                                naziv_sloja = tv.Value.ToString
                                            End If

                                            brojac_xdata = brojac_xdata + 1
                                        Next
                                        ' An empty value or "0" falls back to 8. Any other value
                                        ' must parse as an Integer: "5" gives 5, while non-numeric
                                        ' text throws to the handler.
                                        If (naziv_sloja = "" Or naziv_sloja = "0") Then
                                            lay_kanala = 8
                                        Else
                                            lay_kanala = CInt(naziv_sloja)
                                        End If
                                        ' The order here is fixed: first the reference position is
                                        ' stored, then brisi_desni_dio_uzduznog runs, then the
                                        ' channel number is stored, and finally farbaj_uzduzni
                                        ' runs.
                                        vrati_tocku_uzduzni = bref.Position
                                        brisi_desni_dio_uzduznog(naziv_kanala)
                                        ' This drops the 10-character "ESS_KANAL_" prefix, so
                                        ' "ESS_KANAL_12" becomes "12".
                                        Dim str As String = Microsoft.VisualBasic.Right(naziv_kanala, naziv_kanala.Length - 10)
                                        c_uzduznog_br_kanala = str
                                        farbaj_uzduzni(naziv_kanala, tip_sloja, debljina_sloja, visina_sloja, lay_kanala)
                                    End If


                                Next
                            End If

                            ' Reached for every channel whose reference loop finishes, whether or
                            ' not any references matched.
                            trans.Commit()
                            trans.Dispose()
                        End Using
' The label sits inside the For b loop, so both a normal finish and the jump from the
' missing-xdata case continue with the next list item.
preskoci_kanal:
                    End If
                Next
            Else
                ' Split keeps spaces around the names, so "12, 14" yields " 14", which matches
                ' only a list entry with the same leading space. Empty parts, as in "12,,14",
                ' match only an empty list entry.
                Dim niz_kanala() As String = nazivi_kanala.ToString.Split(",")
                ' Each requested name is compared against every list item, and repeated names in
                ' the list are processed again. The per-channel body matches the single-name
                ' branch above.
                For j = 0 To UBound(niz_kanala)
                    For b = 0 To mypalleteWD.ListView1.Items.Count - 1
                        If (niz_kanala(j) = mypalleteWD.ListView1.Items(b).SubItems.Item(0).Text) Then
                            naziv_kanala = "ESS_KANAL_" & mypalleteWD.ListView1.Items(b).SubItems.Item(0).Text
                            Using trans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                                Dim idColl As New Teigha.DatabaseServices.ObjectIdCollection()
                                Dim filterType(2) As Teigha.DatabaseServices.TypedValue
                                filterType.SetValue(New Teigha.DatabaseServices.TypedValue(2, "ESSO_POINTER"), 0)
                                filterType.SetValue(New Teigha.DatabaseServices.TypedValue(1001, naziv_kanala & "_N"), 1)
                                filterType.SetValue(New Teigha.DatabaseServices.TypedValue(8, naziv_kanala), 2)
                                Dim filterList As New Bricscad.EditorInput.SelectionFilter(filterType)
                                Dim ed As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim selectRes As Bricscad.EditorInput.PromptSelectionResult = ed.SelectAll(filterList)
                                If selectRes.Status <> Bricscad.EditorInput.PromptStatus.OK Then
                                Else
                                    Dim selectionSet As Bricscad.EditorInput.SelectionSet = selectRes.Value
                                    idColl = New Teigha.DatabaseServices.ObjectIdCollection(selectionSet.GetObjectIds)

                                    For Each id In idColl
                                        Dim dbObject As Teigha.DatabaseServices.Entity = trans.GetObject(id, Teigha.DatabaseServices.OpenMode.ForRead)
                                        Dim bref As Teigha.DatabaseServices.BlockReference = dbObject

                                        Dim visina_sloja As String = "3"
                                        Dim boja_sloja As String = "0"
                                        Dim debljina_sloja As String = "0.1"
                                        Dim tip_sloja As String = "1"
                                        Dim naziv_sloja As String = "0"

                                        Dim lay_kanala As Integer = 8
                                        Dim brojac_xdata As Integer = 0
                                        Dim xdata As Teigha.DatabaseServices.ResultBuffer
                                        ' Same xdata layout as the single-name branch: position 0
                                        ' is the application name and values are read by index.
                                        xdata = dbObject.GetXDataForApplication(naziv_kanala & "_N")
                                        If xdata Is Nothing Then
                                            ' Jumps out of this channel's transaction without
                                            ' Commit and resumes with the next list item for the
                                            ' same requested name.
                                            GoTo preskoci_kanal2
                                        Else
                                            For Each tv As Teigha.DatabaseServices.TypedValue In xdata
                                                If brojac_xdata = 1 Then
                                                    boja_sloja = tv.Value.ToString
                                                End If
                                                If brojac_xdata = 2 Then
                                                    tip_sloja = CDbl(tv.Value.ToString)
                                                End If
                                                If brojac_xdata = 3 Then
                                                    debljina_sloja = tv.Value.ToString
                                                    ' Same culture probe as in the single-name branch,
                                                    ' so the thickness text uses the current decimal
                                                    ' separator.
                                                    Dim probni_broj As Double = 0.6
                                                    If Mid(probni_broj, 2, 1) = "," Then debljina_sloja = debljina_sloja.Replace(".", ",")
                                                    If Mid(probni_broj, 2, 1) = "." Then debljina_sloja = debljina_sloja.Replace(",", ".")
                                                End If
                                                If brojac_xdata = 5 Then
                                                    visina_sloja = CDbl(tv.Value.ToString)
                                                End If
                                                If brojac_xdata = 6 Then
                                                    naziv_sloja = tv.Value.ToString
                                                End If
                                                brojac_xdata = brojac_xdata + 1
                                            Next
                                            ' Same rule as above: an empty value or "0" gives 8,
                                            ' and anything else must parse as an Integer.
                                            If (naziv_sloja = "" Or naziv_sloja = "0") Then
                                                lay_kanala = 8
                                            Else
                                                lay_kanala = CInt(naziv_sloja)
                                            End If

                                            vrati_tocku_uzduzni = bref.Position
                                            brisi_desni_dio_uzduznog(naziv_kanala)
                                            Dim str As String = Microsoft.VisualBasic.Right(naziv_kanala, naziv_kanala.Length - 10)
                                            c_uzduznog_br_kanala = str
                                            farbaj_uzduzni(naziv_kanala, tip_sloja, debljina_sloja, visina_sloja, lay_kanala)
                                        End If

                                    Next
                                End If
                                ' Commits once per matched channel, after all of its references
                                ' have been handled.
                                trans.Commit()
                                trans.Dispose()
                            End Using
preskoci_kanal2:
                        End If

                    Next
                Next
            End If

        End If
        ' Reached after success, or when the request tag did not match.
        Call SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
        Exit Sub
greska_redraw:
        ' Err.Description carries the message from whichever statement failed. Transactions
        ' already committed for earlier channels are not rolled back by this handler.
        Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & "ESSPRSLIKE: " & Err.Description & vbLf)
        Call SetFocus(Bricscad.ApplicationServices.Application.MainWindow.Handle)
    End Sub

End Class
