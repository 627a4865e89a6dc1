Imports System.IO
Imports Bricscad.Host
Imports minevo
Imports Xunit

' A channel drawn as a user draws it, behind ESSkanal's licence check: the settings loaded, then
' frm_kanal, Crtaj, and the manholes' points, Enter ending the channel.
Public Class KanalTests
    Public Sub New()
        HostProgram.Load(GetType(UserControl1).Assembly)
        HostProgram.NewDocument()
        HostProgram.Execute("ESScad")
    End Sub

    Private Shared Function Crtaj(naziv As String, ParamArray tocke As String()) As String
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

    <Fact>
    Public Sub ManholesAndPipesWithTheirRecordsAndTheChannelsList()
        Dim crtez = Crtaj("Glavni", "0,0", "30,40", "60,40").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim okna = crtez.Where(Function(l) l.Contains(" INSERT ") AndAlso l.Contains("1000=""REVIZIJSKO OKNO""")).ToArray()
        Dim cijevi = crtez.Where(Function(l) l.Contains(" LINE ") AndAlso l.Contains("1000=CIJEV")).ToArray()
        Assert.Equal(3, okna.Length)
        Assert.Equal(2, cijevi.Length)
        Assert.Contains("start=0,0,0 end=30,40,0", cijevi(0))
        Assert.Contains(crtez, Function(l) l.Contains("1001=ESScad_KANAL1 "))
        Assert.Contains(crtez, Function(l) l.Contains("1001=ESScad_KANAL_POSTAVKE_1 1000=Glavni"))
    End Sub
End Class
