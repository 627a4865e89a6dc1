Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices

''' <summary>
''' Rotating a channel (ESSrotKANAL). zakreni_kanal fills it for the channel of the picked object
''' (broj_k_zakreni_kanal_public, its layer LEJER_GL_OBJEKTA_zakreni_kan): RadioButton1 rotates the
''' channel, RadioButton2 puts a rotated one back. Either turns the order of the channel's list
''' ("ESScad_KANAL" and the number) round and sets the rotated flag (field 3 of its settings
''' circles) to "1" or "0"; the pipes keep their direction, so a rotated channel's slopes read the
''' other way (UTVRDIVANJE_FLIP_KANALA). The chainages are counted along the new order and the
''' channel's profiles drawn again (ESSPRSLIKE).
''' </summary>
Public Class Form_zakreni_kan

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
        Dim broj_s As String = broj_k_zakreni_kanal_public
        Dim zakrenut As String = "0"
        If RadioButton1.Checked Then zakrenut = "1"
        ' The chosen state is already the channel's own: nothing to turn.
        If UTVRDIVANJE_FLIP_KANALA(broj_s) = zakrenut Then Exit Sub
        Dim oibovi As String = oibovi_postojeceg_kanala("ESS_KANAL_" & broj_s)
        If oibovi = "" Then Exit Sub

        Dim lista() As String = oibovi.Split(";"c)
        Array.Reverse(lista)
        promjeni_podatke_u_krugu_rekonekt(broj_s, String.Join(";", lista))

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim filList(1) As TypedValue
            filList(0) = New TypedValue(DxfCode.Start, "Circle,")
            filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL_POSTAVKE_" & broj_s)
            Dim psr As PromptSelectionResult = doc.Editor.SelectAll(New SelectionFilter(filList))
            If psr.Status = PromptStatus.OK Then
                For Each id As ObjectId In psr.Value.GetObjectIds()
                    Module2.upisi_podatak(tr.GetObject(id, OpenMode.ForWrite), "ESScad_KANAL_POSTAVKE_" & broj_s, 3, zakrenut)
                Next
            End If
            ' A channel without its settings circle gets one with the defaults zakreni_kanal uses.
            If psr.Status <> PromptStatus.OK Then Module2.krug_s_podacima(tr, "ESScad_KANAL_POSTAVKE_" & broj_s, {"Kanal_" & broj_s, "Mjesoviti", zakrenut})
            tr.Commit()
        End Using

        ' The chainage runs from 0 along the new order. The branch manhole of a side channel, at
        ' one end, belongs to the other channel and keeps its chainage there.
        Dim stac As New List(Of String)(lista)
        If Not na_kanalu(stac(stac.Count - 1), broj_s) Then stac.RemoveAt(stac.Count - 1)
        If Not na_kanalu(stac(0), broj_s) Then stac.RemoveAt(0)
        mjenjaj_podatke_stacionaze_i_tro_desnim_oibovima("0", String.Join(";", stac), broj_s, broj_s)

        ' The profiles of the channel follow the new order.
        Application.SetSystemVariable("USERS1", "ELNEVO")
        Application.SetSystemVariable("USERS2", broj_s)
        doc.SendStringToExecute("ESSPRSLIKE ", True, False, False)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' True when object oib lies on the layer of channel broj_s.
    ''' </summary>
    Private Function na_kanalu(ByVal oib As String, ByVal broj_s As String) As Boolean
        Dim id As ObjectId = Module2.nadi_objekt_kanala(oib)
        If id = ObjectId.Null Then Return False
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            na_kanalu = CType(tr.GetObject(id, OpenMode.ForRead), Entity).Layer = "ESS_KANAL_" & broj_s
            tr.Commit()
        End Using
    End Function

End Class
