Imports Xunit

' ESSkanal's job: a channel of manholes and pipes with their records and the channel's list; a
' second channel branching from a manhole of the first.
Public Class KanalTests
    <Fact>
    Public Sub ManholesAndPipesWithTheirRecordsAndTheChannelsList()
        Dim crtez = Kanali.DvaKanala()
        Dim okna = Kanali.Redovi(crtez, "1000=""REVIZIJSKO OKNO""")
        Dim cijevi = Kanali.Redovi(crtez, "1000=CIJEV")
        Assert.Equal(4, okna.Length)
        Assert.Equal(3, cijevi.Length)
        Assert.Contains("start=30,40,0 end=0,0,0", cijevi(0))
        Assert.Single(Kanali.Redovi(crtez, "1001=ESScad_KANAL1 "))
        Assert.Single(Kanali.Redovi(crtez, "1001=ESScad_KANAL2 "))
        Assert.Single(Kanali.Redovi(crtez, "1001=ESScad_KANAL_POSTAVKE_1 1000=Glavni"))
        ' The branch manhole belongs to both channels (field 22).
        Assert.Single(okna, Function(o) o.Contains("pos=30,40,0") AndAlso o.Contains("1000=1;2 "))
        ' The inverts rise upstream from the outlet by the 1 % slope: 100 - 2 = 98 at RO1, 98.5 at
        ' RO2 (50 m), 98.8 at RO3 (30 m); the branch from its junction's 98.5, 98.9 after 40 m.
        Dim kote = {"1000=0 1000=98 ", "1000=50 1000=98.5 ", "1000=80 1000=98.8 ", "1000=40 1000=98.9 "}
        For i = 0 To 3
            Assert.Contains(kote(i), okna(i))
        Next
    End Sub
End Class
