Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Host

' The drawing both sizing parts work on (kanal.txt, next to this file), and step 2 (Form_h1)
' played as the user plays it.
Friend Module Kanal
    ' Opens the drawing afresh as the active document.
    Friend Sub Otvori()
        HostProgram.Open(Path.Combine(Path.GetDirectoryName(Ovdje()), "kanal.txt"))
    End Sub

    Private Function Ovdje(<CallerFilePath> Optional datoteka As String = "") As String
        Return datoteka
    End Function

    ' When Form_h1 shows: the first channel is chosen (Load), each pipe's area (column 7) and
    ' column 8 typed in, Dimenzioniraj clicked, the rows' Q, DN, h/D and v kept, Zatvori clicked.
    Friend Function Korak2(povrsine As String(), stupac8 As String()) As List(Of String())
        Dim redovi As New List(Of String())
        FileDialogs.WhenShown(Function(f) f.Name = "Form_h1",
            Sub(f)
                Dim tablica = DirectCast(f.Controls("DataGridView1"), DataGridView)
                For i = 0 To tablica.Rows.Count - 1
                    tablica.Rows(i).Cells(7).Value = povrsine(i)
                    tablica.Rows(i).Cells(8).Value = stupac8(i)
                Next
                DirectCast(f.Controls("Button2"), Button).PerformClick()
                For Each red As DataGridViewRow In tablica.Rows
                    redovi.Add(Enumerable.Range(9, 4).Select(Function(k) CStr(red.Cells(k).Value)).ToArray())
                Next
                DirectCast(f.Controls("Button1"), Button).PerformClick()
            End Sub)
        Return redovi
    End Function

    ' The DUMP line of the entity that holds all the given parts.
    Friend Function Linija(ParamArray dijelovi As String()) As String
        Return HostProgram.DumpText().Split(ChrW(10)).First(Function(l) dijelovi.All(Function(d) l.Contains(d)))
    End Function
End Module
