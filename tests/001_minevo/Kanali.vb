Imports Bricscad.Host
Imports minevo

' Channels drawn as a user draws them, behind ESSkanal's licence check: the settings loaded, then
' frm_kanal with its name, Crtaj, and the manholes' points, Enter ending the channel. A point on an
' existing manhole starts a branch there.
Public Module Kanali
    Public Function Crtaj(naziv As String, ParamArray tocke As String()) As String
        For Each t In tocke
            HostProgram.Input.Enqueue(t)
        Next
        HostProgram.Input.Enqueue("")
        FileDialogs.WhenShown(Function(f) TypeOf f Is minevo.kanal,
            Sub(f)
                frm_kanal.TextBox1.Text = naziv
                frm_kanal.Button1.PerformClick()
            End Sub)
        HostProgram.Execute("CALL Module1.Pocetne_postavke")
        HostProgram.Execute("SHOW Module1.frm_kanal")
        Return HostProgram.DumpText()
    End Function

    ' A new drawing with the palette shown and two channels: 1 "Glavni" (0,0)-(30,40)-(60,40) and
    ' 2 "Sporedni" branching from its middle manhole to (30,80).
    Public Function DvaKanala() As String
        HostProgram.Load(GetType(UserControl1).Assembly)
        HostProgram.NewDocument()
        HostProgram.Execute("ESScad")
        Crtaj("Glavni", "0,0", "30,40", "60,40")
        Return Crtaj("Sporedni", "30,40", "30,80")
    End Function

    ' The lines of a DUMP that carry the given text.
    Public Function Redovi(crtez As String, sadrzi As String) As String()
        Return crtez.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.Contains(sadrzi)).ToArray()
    End Function

    ' The DUMP line of the entity with the given handle (other lines may end a record's id with it).
    Public Function Red(crtez As String, rucka As String) As String
        Return Redovi(crtez, rucka & " ").First(Function(l) l.StartsWith(rucka & " "))
    End Function

    ' The handle of the first DUMP line that carries every given text.
    Public Function Rucka(crtez As String, ParamArray sadrzi As String()) As String
        Return Redovi(crtez, sadrzi(0)).First(Function(l) sadrzi.All(Function(s) l.Contains(s))).Split(" "c)(0)
    End Function

    ' Runs the line (a command or a host line) with the answers given; returns the drawing.
    Public Function Pokreni(ParamArray redovi As String()) As String
        For Each r In redovi.Skip(1)
            HostProgram.Input.Enqueue(r)
        Next
        HostProgram.Execute(redovi(0))
        Return HostProgram.DumpText()
    End Function

    ' Closes the next message box; gives its title, or with tekst its message (as the user reads it).
    Public Function Poruka(Optional tekst As Boolean = False) As Func(Of String)
        Dim naslov As String = Nothing
        FileDialogs.WhenShown(Function(f) f.GetType().Name = "MessageBoxForm",
            Sub(f)
                naslov = If(tekst, f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), f.Text)
                f.Close()
            End Sub)
        Return Function() naslov
    End Function
End Module
