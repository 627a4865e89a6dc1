' Stand-in of the outside assembly ess_v20_1. Part 001 tells its Class1, through the ESSULT routines,
' of each change it has made to a channel (a profile drawn or erased, a manhole changed or deleted, levels
' computed, a pipe reconnected) and of a query about the drawing; none of them answers anything. What
' received these notices outside the program is not here: the stand-in keeps them in a journal, one line
' each, in the text file ESScad\ess_v20_1.txt of the user's application data folder.
Public Class Class1

    ''' <summary>The longitudinal profile of the channel was drawn (its palette row shows it).</summary>
    Public Shared Sub ESSULT2(kanal As String)
        zapisi("ESSULT2", "uzduzni profil kanala " & kanal & " nacrtan")
    End Sub

    ''' <summary>The longitudinal profile of the channel was erased.</summary>
    Public Shared Sub ESSULT4(kanal As String)
        zapisi("ESSULT4", "uzduzni profil kanala " & kanal & " obrisan")
    End Sub

    ''' <summary>A pipe was reconnected to a manhole of another channel (ESSrekonekt).</summary>
    Public Shared Sub ESSULT13()
        zapisi("ESSULT13", "cijev prespojena na okno drugog kanala")
    End Sub

    ''' <summary>The data or levels of a manhole (its id) of the channel were changed.</summary>
    Public Shared Sub ESSULT14(oib As String, kanal As String)
        zapisi("ESSULT14", "okno " & oib & " kanala " & kanal & " promijenjeno")
    End Sub

    ''' <summary>A manhole (its id) was deleted from the channel.</summary>
    Public Shared Sub ESSULT15(oib As String, kanal As String)
        zapisi("ESSULT15", "okno " & oib & " obrisano iz kanala " & kanal)
    End Sub

    ''' <summary>The levels of the channel (number and name as the palette lists it) were computed.</summary>
    Public Shared Sub ESSULT16(kanal As String, naziv_kanala As String)
        zapisi("ESSULT16", "kote kanala " & kanal & " (" & naziv_kanala & ") izracunate")
    End Sub

    ''' <summary>A query about the drawing (its name) is sent.</summary>
    Public Shared Sub ESSULT17(ime_crteza As String)
        zapisi("ESSULT17", "upit za crtez " & ime_crteza)
    End Sub

    Private Shared Sub zapisi(rutina As String, tekst As String)
        Dim mapa As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ESScad")
        IO.Directory.CreateDirectory(mapa)
        IO.File.AppendAllText(IO.Path.Combine(mapa, "ess_v20_1.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & rutina & ": " & tekst & vbCrLf)
    End Sub

End Class
