' Loads survey points (a name followed by X, Y and Z) from space-separated TXT or comma-separated
' CSV files into ListView1, where they can be sorted, saved back as TXT or CSV, or drawn as point
' entities in model space of the active BricsCAD drawing. ListView1 is the state all handlers
' share: the two loaders replace its rows, the sort rebuilds them, and the savers and the drawing
' step read them. Both savers first create or empty the chosen file, because dodaj_upis_u_datoteku
' only appends to a file that already exists. The drawing step copies the coordinates into LIST_x,
' LIST_y and LIST_z before it creates any entity.
Imports System.IO
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors


Public Class Form_ispis_tocaka

    ''' <summary>
    ''' Closes the form and does nothing else.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Other failures are passed over silently, but a failed write is reported and the form
        ' stays open.
        On Error Resume Next
        ' The name is misleading: the variable holds the output line, and its empty starting value
        ' is first used to create or truncate the target file.
        Dim txt_error As String = ""

        SaveFileDialog1.Filter = "TXT Files (*.txt*)|*.txt"

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Err.Clear()
            ' Writing an empty string with append set to False leaves an empty file at the chosen
            ' path, so the appends that follow start clean and the file exists when
            ' dodaj_upis_u_datoteku checks for it.
            My.Computer.FileSystem.WriteAllText(SaveFileDialog1.FileName, txt_error, False)
            If Err.Number <> 0 Then MsgBox(Err.Description) : Exit Sub
        Else
            Exit Sub
        End If

        For index As Integer = 0 To ListView1.Items.Count - 1 Step 1
            ' Builds a line from "name X Y Z", using the first four columns of the row, and then
            ' collapses any repeated spaces inside the cell texts.
            txt_error = ListView1.Items(index).Text & " " & ListView1.Items(index).SubItems(1).Text & " " & ListView1.Items(index).SubItems(2).Text & " " & ListView1.Items(index).SubItems(3).Text

            txt_error = brisi_visak_razmaka(txt_error)

            Err.Clear()
            dodaj_upis_u_datoteku(txt_error)
            If Err.Number <> 0 Then MsgBox(Err.Description) : Exit Sub
        Next

        Me.Close()
    End Sub

    ''' <summary>
    ''' Shrinks runs of spaces to a single space by replacing runs of eight, seven and so on down to
    ''' two, longest first. For example, a run of ten spaces becomes one plus two (three spaces)
    ''' after the eight-space pass, and the three-space pass then reduces it to one. The string is
    ''' not trimmed, so a line that starts with spaces still starts with one space.
    ''' </summary>
    Public Function brisi_visak_razmaka(ByVal str_string As String) As String
        str_string = str_string.Replace("        ", " ")
        str_string = str_string.Replace("       ", " ")
        str_string = str_string.Replace("      ", " ")
        str_string = str_string.Replace("     ", " ")
        str_string = str_string.Replace("    ", " ")
        str_string = str_string.Replace("   ", " ")
        str_string = str_string.Replace("  ", " ")
        Return str_string
    End Function

    ''' <summary>
    ''' Appends one line to the file currently named in SaveFileDialog1 and always returns True, so
    ''' callers learn of a failure only through Err.
    ''' </summary>
    Public Function dodaj_upis_u_datoteku(ByVal red_teksta As String) As Object
        ' If the file does not exist, nothing is written and no error is raised, which is why both
        ' savers create the file before their loops.
        If My.Computer.FileSystem.FileExists(SaveFileDialog1.FileName) Then
            ' The file is opened, flushed and closed for every line, so each row is on disk before
            ' the next one is written.
            Dim objWriter As System.IO.StreamWriter = System.IO.File.AppendText(SaveFileDialog1.FileName)
            objWriter.WriteLine(red_teksta)
            objWriter.Flush()
            objWriter.Close()
        End If

        dodaj_upis_u_datoteku = True
    End Function

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        On Error Resume Next
        Dim txt_error As String = ""

        SaveFileDialog1.Filter = "CSV Files (*.csv*)|*.csv"

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Err.Clear()
            My.Computer.FileSystem.WriteAllText(SaveFileDialog1.FileName, txt_error, False)
            If Err.Number <> 0 Then MsgBox(Err.Description) : Exit Sub
        Else
            Exit Sub
        End If

        For index As Integer = 0 To ListView1.Items.Count - 1 Step 1

            ' Decimal commas are turned into dots in the ListView cells themselves, so the comma
            ' can serve as the field separator; the change stays visible in the list after saving.
            ListView1.Items(index).SubItems(0).Text = ListView1.Items(index).SubItems(0).Text.Replace(",", ".") 'zamijeni "," sa "."
            ListView1.Items(index).SubItems(1).Text = ListView1.Items(index).SubItems(1).Text.Replace(",", ".") 'zamijeni "," sa "."
            ListView1.Items(index).SubItems(2).Text = ListView1.Items(index).SubItems(2).Text.Replace(",", ".") 'zamijeni "," sa "."
            ListView1.Items(index).SubItems(3).Text = ListView1.Items(index).SubItems(3).Text.Replace(",", ".") 'zamijeni "," sa "."

            ' SubItems(0) is the item's own text, which is the point name, so each line reads
            ' "name,X,Y,Z".
            txt_error = ListView1.Items(index).SubItems(0).Text & "," & ListView1.Items(index).SubItems(1).Text & "," & ListView1.Items(index).SubItems(2).Text & "," & ListView1.Items(index).SubItems(3).Text

            txt_error = brisi_visak_razmaka(txt_error)

            Err.Clear()
            dodaj_upis_u_datoteku(txt_error)
            If Err.Number <> 0 Then MsgBox(Err.Description) : Exit Sub
        Next

        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' With zero rows or one row there is nothing to order, so the list is left as it is.
        If ListView1.Items.Count > 1 Then

            ' The array has exactly one slot per row, because VB array bounds are inclusive.
            Dim spojeni_retci(ListView1.Items.Count - 1) As String
            For index As Integer = 0 To ListView1.Items.Count - 1 Step 1
                ' Fields are joined with "/" and split again after sorting, so a name containing
                ' "/" would shift its coordinates into the wrong columns. A row read from a short line
                ' keeps just the columns it has.
                spojeni_retci(index) = String.Join("/", ListView1.Items(index).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))
            Next


            ' The sort uses the default string comparison, so names sort as text rather than as
            ' numbers. For example, "10/..." comes before "2/..." because "1" sorts before "2".
            Array.Sort(spojeni_retci)

            ListView1.Items.Clear() 'obrisi sve iz listview1
            For o As Integer = 0 To UBound(spojeni_retci) Step 1
                Dim polja_retka() As String = spojeni_retci(o).Split("/")
                Dim newItems As New ListViewItem

                ' Only fields 0 to 3 are restored, so any fields beyond the fourth, produced by a
                ' "/" in the text, are dropped.
                For index As Integer = 0 To UBound(polja_retka) Step 1
                    If index = 0 Then 'kada smo u prvom rijecniku temporary
                        newItems = ListView1.Items.Add(polja_retka(index))
                    Else
                        If index = 1 Then 'kada smo u drugom rijecniku temporary
                            newItems.SubItems.Add(polja_retka(index))
                        End If
                        If index = 2 Then 'kada smo u trecem rijecniku temporary
                            newItems.SubItems.Add(polja_retka(index))
                        End If
                        If index = 3 Then 'kada smo u cetvrtom rijecniku temporary
                            newItems.SubItems.Add(polja_retka(index))
                        End If
                    End If
                Next
            Next
        End If
    End Sub

    Private Sub Form_ispis_tocaka_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        On Error Resume Next

        ' The name is reset so no earlier selection is offered again, and Multiselect lets several
        ' files load into one list.
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.DefaultExt = ".txt"
        OpenFileDialog1.Filter = "TXT Files (*.txt*)|*.txt"
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.RestoreDirectory = True

        Dim result As DialogResult = Me.OpenFileDialog1.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then

            'Clear listview
            ListView1.Items.Clear() 'obrisi sav teren

            Dim procitani_redak As String
            Dim fileReader As System.IO.StreamReader

            ' Each of the selected files is read in turn.
            For Each ime_datoteke As String In OpenFileDialog1.FileNames
                fileReader = System.IO.File.OpenText(ime_datoteke)

                ' Peek returns -1 at end of stream, so the loop reads every line, including a last
                ' line with no line break.
                Do While fileReader.Peek() >= 0

                    procitani_redak = fileReader.ReadLine()

                    ' Collapsing spaces first means several spaces between columns still yield one
                    ' field per column when splitting on a single space.
                    procitani_redak = brisi_visak_razmaka(procitani_redak)

                    ' Lines without any space, such as blank lines or single words, are skipped
                    ' before a row is created.
                    If InStr(1, procitani_redak, " ") = 0 Then Continue Do 'ako je tekst bez tog znaka, idi dalje

                    Dim words() As String = procitani_redak.Split(" ")

                    ' RADI!
                    Dim newitems As New ListViewItem
                    ' The first field becomes the row's name and leads the item text; fields after
                    ' the fourth are ignored.
                    newitems = ListView1.Items.Add(words(0))


                    'korekcija ako postoje uvjeti u kojima nema nule prije decimalnih znamenki
                    If Strings.Left(words(1), 1) = "." Then
                        ' Adds the missing leading zero to values such as ".25", giving "0.25".
                        words(1) = "0" & words(1)
                        words(1) = words(1).Replace(" ", "")
                    End If
                    If Strings.Left(words(1), 2) = "-." Then
                        ' Puts a zero between the sign and the point. For example, "-.25" gives
                        ' "-" & "0" & ".25", which is "-0.25".
                        words(1) = Strings.Left(words(1), 1) & "0" & Strings.Right(words(1), words(1).Length - 1)
                        words(1) = words(1).Replace(" ", "")
                    End If


                    If Strings.Left(words(2), 1) = "." Then
                        words(2) = "0" & words(2)
                        words(2) = words(2).Replace(" ", "")
                    End If
                    If Strings.Left(words(2), 2) = "-." Then
                        words(2) = Strings.Left(words(2), 1) & "0" & Strings.Right(words(2), words(2).Length - 1)
                        words(2) = words(2).Replace(" ", "")
                    End If


                    If Strings.Left(words(3), 1) = "." Then
                        words(3) = "0" & words(3)
                        words(3) = words(3).Replace(" ", "")
                    End If
                    If Strings.Left(words(3), 2) = "-." Then
                        words(3) = Strings.Left(words(3), 1) & "0" & Strings.Right(words(3), words(3).Length - 1)
                        words(3) = words(3).Replace(" ", "")
                    End If

                    ' The three coordinates become subitems 1 to 3, the columns the savers, the
                    ' sort and the drawing step read.
                    newitems.SubItems.Add(words(1))
                    newitems.SubItems.Add(words(2))
                    newitems.SubItems.Add(words(3))
                Loop
                fileReader.Close()
            Next
        End If
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        On Error Resume Next

        OpenFileDialog1.FileName = ""
        OpenFileDialog1.DefaultExt = ".csv"
        OpenFileDialog1.Filter = "CSV Files (*.csv*)|*.csv"
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.RestoreDirectory = True

        Dim result As DialogResult = Me.OpenFileDialog1.ShowDialog
        If result = Windows.Forms.DialogResult.OK Then

            'Clear listview
            ListView1.Items.Clear() 'obrisi sav teren

            Dim procitani_redak As String
            Dim fileReader As System.IO.StreamReader

            ' Each of the selected files is read in turn.
            For Each ime_datoteke As String In OpenFileDialog1.FileNames
                fileReader = System.IO.File.OpenText(ime_datoteke)

                ' Same reading loop as the TXT loader, except fields are split on commas. Spaces
                ' are collapsed but not removed, so a field written as " 1.5" keeps its leading
                ' space.
                Do While fileReader.Peek() >= 0

                    procitani_redak = fileReader.ReadLine()

                    procitani_redak = brisi_visak_razmaka(procitani_redak)

                    ' Lines with no comma are skipped, which drops blank lines and lines that are
                    ' not data.
                    If InStr(1, procitani_redak, ",") = 0 Then Continue Do 'ako je tekst bez tog znaka, idi dalje

                    Dim words() As String = procitani_redak.Split(",")

                    ' RADI!
                    Dim newitems As New ListViewItem
                    newitems = ListView1.Items.Add(words(0))

                    'korekcija ako postoje uvjeti u kojima nema nule prije decimalnih znamenki
                    If Strings.Left(words(1), 1) = "." Then
                        words(1) = "0" & words(1)
                        words(1) = words(1).Replace(" ", "")
                    End If
                    If Strings.Left(words(1), 2) = "-." Then
                        words(1) = Strings.Left(words(1), 1) & "0" & Strings.Right(words(1), words(1).Length - 1)
                        words(1) = words(1).Replace(" ", "")
                    End If


                    If Strings.Left(words(2), 1) = "." Then
                        words(2) = "0" & words(2)
                        words(2) = words(2).Replace(" ", "")
                    End If
                    If Strings.Left(words(2), 2) = "-." Then
                        words(2) = Strings.Left(words(2), 1) & "0" & Strings.Right(words(2), words(2).Length - 1)
                        words(2) = words(2).Replace(" ", "")
                    End If


                    If Strings.Left(words(3), 1) = "." Then
                        words(3) = "0" & words(3)
                        words(3) = words(3).Replace(" ", "")
                    End If
                    If Strings.Left(words(3), 2) = "-." Then
                        words(3) = Strings.Left(words(3), 1) & "0" & Strings.Right(words(3), words(3).Length - 1)
                        words(3) = words(3).Replace(" ", "")
                    End If

                    newitems.SubItems.Add(words(1))
                    newitems.SubItems.Add(words(2))
                    newitems.SubItems.Add(words(3))
                Loop
                fileReader.Close()
            Next
        End If
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        ' The lists are emptied first so that only the current rows are drawn.
        LIST_x.Clear() : LIST_y.Clear() : LIST_z.Clear() 'ocisti listove

        'upisi x,y,z u list
        For index As Integer = 0 To ListView1.Items.Count - 1 Step 1
            ' Rows with missing coordinates or an empty X are skipped whole, so the three lists stay
            ' the same length and aligned by index.
            If ListView1.Items(index).SubItems.Count > 3 AndAlso ListView1.Items(index).SubItems(1).Text <> "" Then 'ako ima zapisa
                LIST_x.Add(ListView1.Items(index).SubItems(1).Text)
                LIST_y.Add(ListView1.Items(index).SubItems(2).Text)
                LIST_z.Add(ListView1.Items(index).SubItems(3).Text)
            End If
        Next

        ' Points go into the drawing that is active when the button is pressed.
        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim docDb As Database = doc.Database

        ' Each point gets its own document lock and transaction, so each point is committed before
        ' the next one is created.
        For indeks_tocke As Integer = 0 To LIST_x.Count - 1 Step 1

            Using thisDrawing As DocumentLock = doc.LockDocument()
                Using tr As Transaction = docDb.TransactionManager.StartTransaction()
                    'Lock the current document for a new transaction - this enables smooth operation if command is repeatedly called/fired

                    'Get block table for reading
                    Dim acBlkTbl As BlockTable
                    ' The block table is opened read-only, only to look up the model space record.
                    acBlkTbl = tr.GetObject(docDb.BlockTableId, OpenMode.ForRead)

                    'Get block table record (Model space) for writing
                    Dim acBlkTblRec As BlockTableRecord
                    ' Model space is opened for write because the new point is appended to it.
                    acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim acPointEnt1 As DBPoint
                    acPointEnt1 = New DBPoint
                    ' The point takes the drawing's current defaults, such as layer and color,
                    ' before its position is set.
                    acPointEnt1.SetDatabaseDefaults(docDb)

                    ' The value is used only to detect the decimal separator: its ToString() under
                    ' the current Windows number format gives "0.6" or "0,6", and the second
                    ' character is that separator.
                    Dim promjer_kruga As Double = 0.6    'uzeti 0.6 mm za promjer

                    'popraviti slovo u decimalnu tocku ako je ovisno o postavljenom "regionalnom modulu". neka preuzima iz windowsa.
                    Dim txt_x As String = LIST_x(indeks_tocke)
                    Dim txt_y As String = LIST_y(indeks_tocke)
                    Dim txt_z As String = LIST_z(indeks_tocke)

                    ' For a comma culture, dots in the coordinates become commas; for example,
                    ' "12.5" becomes "12,5".
                    If Mid(promjer_kruga.ToString(), 2, 1) = "," Then
                        txt_x = txt_x.Replace(".", ",")
                        txt_y = txt_y.Replace(".", ",")
                        txt_z = txt_z.Replace(".", ",")
                    End If

                    ' For a dot culture, commas become dots, so text from either loader matches
                    ' the current format.
                    If Mid(promjer_kruga.ToString(), 2, 1) = "." Then
                        txt_x = txt_x.Replace(",", ".")
                        txt_y = txt_y.Replace(",", ".")
                        txt_z = txt_z.Replace(",", ".")
                    End If

                    ' Each coordinate text, now using the current separator, goes to
                    ' poravnaj_slovo_u_broj, and its result becomes the coordinate.
                    Dim dX As Double = poravnaj_slovo_u_broj(txt_x)
                    Dim dY As Double = poravnaj_slovo_u_broj(txt_y)
                    Dim dZ As Double = poravnaj_slovo_u_broj(txt_z)

                    acPointEnt1.Position = New Point3d(dX, dY, dZ)

                    acBlkTblRec.AppendEntity(acPointEnt1)
                    tr.AddNewlyCreatedDBObject(acPointEnt1, True)
                    ' Committing inside the loop keeps every point added before any later row is
                    ' processed.
                    tr.Commit()
                End Using
            End Using
        Next
        ' The form closes after the last point, whether or not any rows qualified.
        Me.Close()
    End Sub

    Private Sub Button1_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.EnabledChanged

    End Sub
End Class
