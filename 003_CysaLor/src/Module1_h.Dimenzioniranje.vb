Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Partial Module Module1_h

    ''' <summary>
    ''' Returns the ';' list of object ids (manholes R…, pipes C…) of channel broj_s, in channel
    ''' order, from the circle carrying XData "ESScad_KANAL" &amp; broj_s. "" when there is none.
    ''' </summary>
    Public Function oibovi_postojeceg_kanala(ByVal broj_s As String) As String
        Dim oibovi As String = ""
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim filtar(1) As TypedValue
            filtar.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
            filtar.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & broj_s), 1)
            Dim rez As PromptSelectionResult = doc.Editor.SelectAll(New SelectionFilter(filtar))
            If rez.Status = PromptStatus.OK Then
                For Each id As ObjectId In rez.Value.GetObjectIds()
                    Dim podaci As String() = xdata_niz(tr.GetObject(id, OpenMode.ForRead), "ESScad_KANAL" & broj_s)
                    If podaci.Length > 1 Then oibovi = podaci(1)
                Next
            End If
        End Using
        Return oibovi
    End Function

    ''' <summary>
    ''' Returns the name of manhole oib (slot 5 of its "ESScad" XData, slot 2 "REVIZIJSKO OKNO"), or
    ''' oib itself when no such manhole is found. broj_s, the channel, does not change the name.
    ''' </summary>
    Public Function SAZNAJ_IME_RO_A(ByVal oib As String, ByVal broj_s As String) As String
        Dim podaci As String() = xdata_objekta(oib, "INSERT")
        If podaci.Length > 5 AndAlso podaci(2) = "REVIZIJSKO OKNO" Then Return podaci(5)
        Return oib
    End Function

    ''' <summary>
    ''' The strings of entity ent's XData under app, index = slot (0 is the app name).
    ''' </summary>
    Function xdata_niz(ByVal ent As Entity, ByVal app As String) As String()
        Dim rb As ResultBuffer = ent.GetXDataForApplication(app)
        If rb Is Nothing Then Return New String() {}
        Dim niz As New List(Of String)
        For Each tv As TypedValue In rb
            niz.Add(tv.Value.ToString())
        Next
        Return niz.ToArray()
    End Function

    ''' <summary>
    ''' The "ESScad" XData strings of the entity of type vrsta ("Line," or "INSERT") whose slot 1 is
    ''' oib; an empty array when there is none. The entity's id is returned in id.
    ''' </summary>
    Function xdata_objekta(ByVal oib As String, ByVal vrsta As String, Optional ByRef id As ObjectId = Nothing) As String()
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim filtar(1) As TypedValue
            filtar.SetValue(New TypedValue(DxfCode.Start, vrsta), 0)
            filtar.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), 1)
            Dim rez As PromptSelectionResult = doc.Editor.SelectAll(New SelectionFilter(filtar))
            If rez.Status = PromptStatus.OK Then
                For Each eid As ObjectId In rez.Value.GetObjectIds()
                    Dim podaci As String() = xdata_niz(tr.GetObject(eid, OpenMode.ForRead), "ESScad")
                    If podaci.Length > 1 AndAlso podaci(1) = oib Then id = eid : Return podaci
                Next
            End If
        End Using
        Return New String() {}
    End Function

    ''' <summary>
    ''' A number from a drawing or grid string, with either "." or "," as the decimal separator.
    ''' </summary>
    Function broj(ByVal vrijednost As Object) As Double
        Return Val(CStr(vrijednost).Replace(",", "."))
    End Function

    ''' <summary>
    ''' Fills tablica with one row per pipe of channel broj_s, in channel order: id, upstream and
    ''' downstream manhole, material (slot 4), ID/OD (slot 30), plan length, slope % (slot 8),
    ''' area 0, column 8 = pocetno_8, and the current DN (slot 5). Each row's Tag is the pipe's layer.
    ''' </summary>
    Public Sub ispuni_cijevi_kanala(ByVal tablica As DataGridView, ByVal broj_s As String, ByVal pocetno_8 As String)
        tablica.Rows.Clear()
        For Each oib As String In oibovi_postojeceg_kanala(broj_s).Split(";"c)
            If Left(oib, 1) <> "C" Then Continue For
            Dim id As ObjectId
            Dim podaci As String() = xdata_objekta(oib, "Line,", id)
            If podaci.Length < 31 Then Continue For
            Dim duljina As Double, sloj As String
            Using tr As Transaction = Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                Dim cijev As Line = tr.GetObject(id, OpenMode.ForRead)
                duljina = Math.Round(Math.Sqrt((cijev.EndPoint.X - cijev.StartPoint.X) ^ 2 + (cijev.EndPoint.Y - cijev.StartPoint.Y) ^ 2), 2)
                sloj = cijev.Layer
            End Using
            Dim red As Integer = tablica.Rows.Add(oib, SAZNAJ_IME_RO_A(oib_cijevi_prije(oib, broj_s), broj_s), SAZNAJ_IME_RO_A(oib_cijevi_poslije(oib, broj_s), broj_s),
                                                  podaci(4), podaci(30), duljina, podaci(8), "0", pocetno_8, "", podaci(5), "", "")
            tablica.Rows(red).Tag = sloj
        Next
    End Sub

    ''' <summary>
    ''' Highlights the pipe of tablica's current row with CRTAJ_POLY.
    ''' </summary>
    Public Sub oznaci_cijev(ByVal tablica As DataGridView)
        If tablica.CurrentRow Is Nothing Then Exit Sub
        Dim id As ObjectId
        If xdata_objekta(tablica.CurrentRow.Cells(0).Value, "Line,", id).Length = 0 Then Exit Sub
        Using tr As Transaction = Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Dim cijev As Line = tr.GetObject(id, OpenMode.ForRead)
            ZOOM1 = cijev.StartPoint
            ZOOM2 = cijev.EndPoint
        End Using
        CRTAJ_POLY(0.5, 1)
    End Sub

    ''' <summary>
    ''' Fill h/D [%] and velocity v [m/s] of a pipe of size profil (material, ID/OD) carrying Q
    ''' [l/s] at slope pad [%]. Full-pipe velocity by Prandtl-Colebrook with roughness H_HRAPAVOST
    ''' [mm], water at 10 °C; the part-full ratios from ODNOS_Q/H/V (first row with Q/Qf at or
    ''' above the ratio). True when the fill is within ISPUNJENOST_PROFILA; a pipe that cannot
    ''' carry Q at all gives h/D 100 and the full-pipe velocity.
    ''' </summary>
    Public Function hidraulika_cijevi(ByVal Q As Double, ByVal profil As String, ByVal materijal As String, ByVal dn_id As String, ByVal pad As Double, ByRef ispunjenost As Double, ByRef brzina As Double) As Boolean
        Dim D As Double = broj(profil)
        If dn_id = "OD" Then D = D - 2 * broj(vrati_debljinu_stjenke_cijevi(D, materijal, dn_id))
        D = D / 1000
        ispunjenost = 100 : brzina = 0
        If D <= 0 Or pad <= 0 Then Return False
        Dim korijen As Double = Math.Sqrt(2 * 9.81 * D * pad / 100)
        Dim v_puna As Double = -2 * Math.Log10(H_HRAPAVOST / 1000 / (3.71 * D) + 2.51 * 0.00000131 / (D * korijen)) * korijen
        Dim odnos As Double = Q / (v_puna * Math.PI * D * D / 4 * 1000)
        brzina = v_puna
        If odnos > 1 Then Return False
        Dim i As Integer = 0
        Do While i < ODNOS_Q.Count - 1 AndAlso ODNOS_Q(i) < odnos
            i += 1
        Loop
        ispunjenost = ODNOS_H(i) * 100
        brzina = ODNOS_V(i) * v_puna
        Return ispunjenost <= ISPUNJENOST_PROFILA
    End Function

    ''' <summary>
    ''' The smallest catalogue size (odaberi_profil_prvi_put), from MINIMALNI_PROFIL_CIJEVI up,
    ''' that carries Q within the fill limit with a velocity between H_min_brzina and H_max_brzina;
    ''' failing the velocity, the smallest within the fill limit; failing that, the largest size.
    ''' "0" when the material has no catalogue.
    ''' </summary>
    Public Function dimenzioniraj_cijev(ByVal Q As Double, ByVal materijal As String, ByVal dn_id As String, ByVal pad As Double) As String
        Dim rezerva As String = "0"
        Dim zadnji As String = "0"
        Dim h As Double, v As Double
        Dim profil As String = odaberi_profil_prvi_put(MINIMALNI_PROFIL_CIJEVI, materijal, dn_id)
        Do While profil <> "0"
            If hidraulika_cijevi(Q, profil, materijal, dn_id, pad, h, v) Then
                If v >= H_min_brzina And v <= H_max_brzina Then Return profil
                If rezerva = "0" Then rezerva = profil
            End If
            zadnji = profil
            profil = odaberi_profil_prvi_put(broj(profil) + 1, materijal, dn_id)
        Loop
        If rezerva <> "0" Then Return rezerva
        Return zadnji
    End Function

    ''' <summary>
    ''' Sizes the pipes of tablica from upstream down (from its last row: the list runs from the
    ''' outlet upstream) with the flows in column 9 [l/s]: with automatic sizing each gets
    ''' dimenzioniraj_cijev's size, never smaller than the one upstream
    ''' (MINIMALNI_PROFIL_CIJEVI starts at MINIMALNI_PROFIL_CIJEVI_POCETNI and follows the chosen
    ''' sizes); otherwise the DN in column 10 stays. Columns 11 and 12 get fill and velocity, marked
    ''' "!" outside the limits. The size and its wall are written into the pipe's XData (slots 5
    ''' and 29) and its longitudinal profile.
    ''' </summary>
    Public Sub dimenzioniraj_kanal(ByVal tablica As DataGridView)
        MINIMALNI_PROFIL_CIJEVI = MINIMALNI_PROFIL_CIJEVI_POCETNI
        For Each red As DataGridViewRow In tablica.Rows.Cast(Of DataGridViewRow).Reverse()
            If red.IsNewRow Then Continue For
            Dim oib As String = red.Cells(0).Value
            Dim materijal As String = red.Cells(3).Value
            Dim dn_id As String = red.Cells(4).Value
            Dim pad As Double = broj(red.Cells(6).Value)
            Dim Q As Double = broj(red.Cells(9).Value)
            Dim profil As String = CStr(red.Cells(10).Value)
            If KORISITI_AUTOMATSKO_DIMENZIONIRANJE = 1 Then
                Dim novi As String = dimenzioniraj_cijev(Q, materijal, dn_id, pad)
                If novi <> "0" Then profil = novi : MINIMALNI_PROFIL_CIJEVI = Math.Max(MINIMALNI_PROFIL_CIJEVI, broj(novi))
            End If
            Dim h As Double, v As Double
            Dim dobro As Boolean = hidraulika_cijevi(Q, profil, materijal, dn_id, pad, h, v)
            red.Cells(10).Value = profil
            red.Cells(11).Value = Format(h, "0.0") & If(dobro, "", " !")
            red.Cells(12).Value = Format(v, "0.00") & If(v >= H_min_brzina And v <= H_max_brzina, "", " !")
            zapisi_profil_cijevi(oib, red.Tag, profil, dn_id, materijal)
        Next
    End Sub

    ''' <summary>
    ''' Writes size profil and its wall thickness into pipe oib's "ESScad" XData (slots 5 and 29)
    ''' and into the longitudinal profile of layer sloj.
    ''' </summary>
    Public Sub zapisi_profil_cijevi(ByVal oib As String, ByVal sloj As String, ByVal profil As String, ByVal dn_id As String, ByVal materijal As String)
        Dim debljina As String = vrati_debljinu_stjenke_cijevi(broj(profil), materijal, dn_id)
        Dim id As ObjectId
        Dim podaci As String() = xdata_objekta(oib, "Line,", id)
        If podaci.Length < 31 Then Exit Sub
        podaci(5) = profil
        podaci(29) = debljina
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Using DocLock As DocumentLock = doc.LockDocument
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim cijev As Entity = tr.GetObject(id, OpenMode.ForWrite)
                Dim vrijednosti(podaci.Length - 1) As TypedValue
                vrijednosti(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                For i As Integer = 1 To podaci.Length - 1
                    vrijednosti(i) = New TypedValue(DxfCode.ExtendedDataAsciiString, podaci(i))
                Next
                cijev.XData = New ResultBuffer(vrijednosti)
                tr.Commit()
            End Using
        End Using
        PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU(oib, sloj, profil, dn_id, debljina)
    End Sub

End Module
