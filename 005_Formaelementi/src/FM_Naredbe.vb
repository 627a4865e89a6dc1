Imports Bricscad.ApplicationServices
Imports Teigha.Runtime

''' <summary>
''' The commands of the "Alat" palette. ESSVODAcrtanjecvora, which ESScad's ESSVODA queues, shows
''' the palette; the others are the commands its buttons queue, each running its tool's routine.
''' OTVORI_ESS hides the palette and goes back to the ESScad palette.
''' </summary>
Public Class Naredbe
    Friend Shared m_ps As Bricscad.Windows.PaletteSet = Nothing

    ' The palette holds the very instance myPalette, because ubaci reads its controls from there.
    <CommandMethod("ESSVODAcrtanjecvora")>
    Public Shared Sub ESSVODAcrtanjecvora()
        If m_ps Is Nothing Then
            m_ps = New Bricscad.Windows.PaletteSet("Alat")
            m_ps.Size = New Size(430, 720)
            m_ps.Dock = Bricscad.Windows.DockSides.Top
            m_ps.Add("Alat", myPalette)
        End If
        m_ps.Visible = True
    End Sub

    <CommandMethod("OTVORI_ESS")>
    Public Shared Sub OTVORI_ESS()
        If m_ps IsNot Nothing Then m_ps.Visible = False
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        doc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        doc.SendStringToExecute("ESScad ", True, False, False)
    End Sub

    <CommandMethod("Vodubaci")>
    Public Shared Sub Vodubaci()
        ubaci()
    End Sub

    <CommandMethod("Vodtekstpost")>
    Public Shared Sub Vodtekstpost()
        tekst_postavke()
    End Sub

    <CommandMethod("Vodtekst1")>
    Public Shared Sub Vodtekst1()
        ispis_teksta1()
    End Sub

    <CommandMethod("Vodtekst2")>
    Public Shared Sub Vodtekst2()
        ispis_teksta2()
    End Sub

    <CommandMethod("Vodblok")>
    Public Shared Sub Vodblok()
        kreiraj_objekt()
    End Sub

    <CommandMethod("Vodzbroj")>
    Public Shared Sub Vodzbroj()
        specifikacija_cvor()
    End Sub
End Class
