' Lets the user pick points, block insertions or text entities in the active drawing and lists
' each one's coordinates in a Form_ispis_tocaka window. The radio buttons decide both the
' entity-type selection filter and how each selected object is read, so the same choice must hold
' from filtering through the loop. Button2 drives the whole flow: it builds and configures the
' list form, opens one transaction, prompts for a selection, fills one list row per object,
' commits and then shows the list modelessly.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry
Imports Teigha.DatabaseServices

Public Class Forma_tocke
    'Zatvaranje forme
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
    End Sub
    Private Sub Forma_tocke_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Makes points the default choice so that one filter branch always fills filterlist before
        ' a selection is made.
        RadioButton1.Checked = True
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        'Deklaracija varijabli
        Dim acadDoc As Document
        Dim acCurDb As Database
        Dim broj_tocaka As Integer = 0
        Dim acEd As Editor
        Dim promptSelectionResult As PromptSelectionResult
        Dim acSelFtr As SelectionFilter
        Dim trans As Transaction
        ' The dialog is hidden before prompting so the user can pick entities in the drawing; on
        ' cancel the method exits without showing anything again.
        Me.Hide()
        'Instanciranje forme
        Dim form As New Form_ispis_tocaka
        ' The new list form is reused for several purposes, so only the controls needed for a
        ' plain coordinate listing are left visible.
        form.Button2.Visible = True
        form.Button3.Visible = True
        form.Label1.Visible = False
        form.Button4.Visible = False
        form.Button5.Visible = False
        form.Button7.Visible = False
        form.Button8.Visible = False
        acadDoc = Application.DocumentManager.MdiActiveDocument
        acCurDb = acadDoc.Database
        trans = acCurDb.TransactionManager.StartTransaction
        Try
            Dim ols As ObjectIdCollection = New ObjectIdCollection
            ' A single DXF group code 0 entry restricts the selection by entity type name, chosen
            ' from the checked radio button.
            Dim filterlist(0) As TypedValue
            Dim moj_objekt As Entity
            Dim tocka As DBPoint
            Dim blok As BlockReference
            Dim kotna_tacka As DBText
            If RadioButton1.Checked = True Then
                filterlist(0) = New TypedValue(0, "POINT")
            End If
            If RadioButton2.Checked = True Then
                filterlist(0) = New TypedValue(0, "INSERT")
            End If
            If RadioButton3.Checked = True Then
                filterlist(0) = New TypedValue(0, "Text,")
            End If
            acSelFtr = New SelectionFilter(filterlist)
            acEd = Application.DocumentManager.MdiActiveDocument.Editor
            promptSelectionResult = acEd.GetSelection(acSelFtr)
            ' Any non-OK status, such as the user cancelling, ends the command with no list shown;
            ' the Finally block still runs.
            If promptSelectionResult.Status <> PromptStatus.OK Then
                trans.Dispose()
                Exit Sub
            Else
                If promptSelectionResult.Status = PromptStatus.OK Then
                    Dim ssobj As SelectionSet = promptSelectionResult.Value
                    ols = New ObjectIdCollection(ssobj.GetObjectIds())
                    broj_tocaka = 0
                    Dim ids As Object
                    ' broj_tocaka gives a 1-based row number in selection order, shown in the
                    ' first column.
                    For Each ids In ols
                        broj_tocaka = broj_tocaka + 1
                        ' Objects are opened read-only and cast to the type implied by the radio
                        ' button; the filter is what keeps the cast matching the object.
                        moj_objekt = trans.GetObject(ids, OpenMode.ForRead)
                        If RadioButton1.Checked = True Then
                            tocka = moj_objekt
                            Dim listViewItem1 As New System.Windows.Forms.ListViewItem
                            listViewItem1 = form.ListView1.Items.Add(broj_tocaka.ToString)
                            ' Each coordinate is rounded to 3 decimals; for example 12.34567
                            ' becomes 12.346.
                            Dim x As Double = Math.Round(tocka.Position.Coordinate(0), 3)
                            listViewItem1.SubItems.Add(x.ToString)
                            Dim y As Double = Math.Round(tocka.Position.Coordinate(1), 3)
                            listViewItem1.SubItems.Add(y.ToString)
                            Dim z As Double = Math.Round(tocka.Position.Coordinate(2), 3)
                            listViewItem1.SubItems.Add(z)
                        End If
                        If RadioButton2.Checked = True Then
                            blok = moj_objekt
                            Dim listViewItem1 As New System.Windows.Forms.ListViewItem
                            listViewItem1 = form.ListView1.Items.Add(broj_tocaka.ToString)
                            Dim x As Double = Math.Round(blok.Position.X, 3)
                            listViewItem1.SubItems.Add(x.ToString)
                            Dim y As Double = Math.Round(blok.Position.Y, 3)
                            listViewItem1.SubItems.Add(y.ToString)
                            Dim z As Double = Math.Round(blok.Position.Z, 3)
                            listViewItem1.SubItems.Add(z)
                        End If
                        If RadioButton3.Checked = True Then
                            kotna_tacka = moj_objekt
                            Dim listViewItem1 As New System.Windows.Forms.ListViewItem
                            listViewItem1 = form.ListView1.Items.Add(broj_tocaka.ToString)
                            Dim x As Double = Math.Round(kotna_tacka.Position.Coordinate(0), 3)
                            listViewItem1.SubItems.Add(x.ToString)
                            Dim y As Double = Math.Round(kotna_tacka.Position.Coordinate(1), 3)
                            listViewItem1.SubItems.Add(y.ToString)
                            'Sada abiramo kotu koju zapisujemo
                            Dim kota As Double
                            ' Formatting 0.6 with the current culture gives "0.6" or "0,6", so its
                            ' second character reveals the decimal separator in use.
                            kota = 0.6 'ovo je iz razloga da bi mogao provjeriti kako je windows sa točkom ili zarezom. default smo stavili na . ali ak je u regionalnim podesa
                            Dim formatirani_string As String = "0" 'ovo je default string, ako je samo oznaka tocke..default
                            If Mid(kota.ToString, 2, 1) = "," Then
                                ' The text's separator is swapped to the culture's one, e.g.
                                ' "145.27" becomes "145,27" when the separator is a comma; text
                                ' with no separator passes through unchanged.
                                formatirani_string = kotna_tacka.TextString.Replace(".", ",")
                            End If
                            If Mid(kota.ToString, 2, 1) = "." Then
                                formatirani_string = kotna_tacka.TextString.Replace(",", ".")
                            End If
                            ' The elevation comes from the text content rather than the text's own
                            ' Z position; Module_gt.poravnaj_slovo_u_broj turns the prepared
                            ' string into a Double.
                            Dim z As Double = Module_gt.poravnaj_slovo_u_broj(formatirani_string)
                            z = Math.Round(z, 3)
                            listViewItem1.SubItems.Add(z)
                        End If
                    Next
                End If
            End If
            ' The transaction is committed even though objects were only read, and the Finally
            ' block disposes it again on every path.
            trans.Commit()
            trans.Dispose()
        Finally
            If Not (trans Is Nothing) Then
                CType(trans, IDisposable).Dispose()
            End If
        End Try
        ' Shown modelessly, so the list stays open while the user keeps working in the drawing.
        Application.ShowModelessDialog(form)

    End Sub
End Class
