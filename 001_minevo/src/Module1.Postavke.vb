Imports Teigha.DatabaseServices
Imports Teigha.Colors
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Module Module1

#Region "Postavke"

    ' Postavke crteza: skriveni krug s XData "ESScad_POSTAVKE" (Forma_uvoz ga prenosi s kanalima), kao
    ' krugovi "ESScad_KANAL_POSTAVKE_" kanala. Vrijednosti iza imena aplikacije:
    '  1 ESS_SKALA (1040)       2 ESS_D_ISKOPA (1040)      3 ESS_V_TEKSTA (1070)     4 ESS_V_RO1_TEKSTA (1070)
    '  5 ESS_V_RO2_TEKSTA (1070) 6 ESS_N_DULJINA (1070)    7 ESS_P_PAD (1040)        8 ESS_SIT (1000)
    '  9 ESS_I_OKNA (1070)      10 ESS_POINTER (1070)      11 ESS_3D_TEREN (1070)

    ''' <summary>
    ''' Gives a drawing that has no settings yet its settings circle, holding the initial settings.
    ''' </summary>
    Public Sub PROVJERI_POSTAVKE_ESSCAD()
        If krugovi_postavki().Length = 0 Then
            Pocetne_postavke()
            spremi_postavke()
        End If
    End Sub

    Public Sub PROVJERI_POSTAVKE_ELNEVO()
        PROVJERI_POSTAVKE_ESSCAD()
    End Sub

    ''' <summary>
    ''' Loads the drawing's settings into the globals; a drawing without settings gets the initial ones.
    ''' </summary>
    Public Sub Pocetne_postavke()
        ESS_SKALA = 1
        ESS_D_ISKOPA = 0.1
        ESS_V_TEKSTA = 1
        ESS_V_RO1_TEKSTA = 1
        ESS_V_RO2_TEKSTA = 1
        ESS_N_DULJINA = 1
        ESS_P_PAD = 1
        ESS_SIT = "m"
        ESS_I_OKNA = 0
        ESS_POINTER = 1
        ESS_3D_TEREN = 0

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            For Each id As ObjectId In krugovi_postavki()
                Dim v As TypedValue() = CType(acTrans.GetObject(id, OpenMode.ForRead), Entity).GetXDataForApplication("ESScad_POSTAVKE").AsArray
                ESS_SKALA = v(1).Value
                ESS_D_ISKOPA = v(2).Value
                ESS_V_TEKSTA = v(3).Value
                ESS_V_RO1_TEKSTA = v(4).Value
                ESS_V_RO2_TEKSTA = v(5).Value
                ESS_N_DULJINA = v(6).Value
                ESS_P_PAD = v(7).Value
                ESS_SIT = v(8).Value
                ESS_I_OKNA = v(9).Value
                ESS_POINTER = v(10).Value
                ESS_3D_TEREN = v(11).Value
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Stores the settings globals in the drawing's settings circle (made if the drawing has none).
    ''' </summary>
    Public Sub spremi_postavke()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim krugovi As ObjectId() = krugovi_postavki()
        Using acDocLck As DocumentLock = acDoc.LockDocument
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                registriraj_aplikaciju(acTrans, "ESScad_POSTAVKE")
                If krugovi.Length = 0 Then krugovi = New ObjectId() {Module2.nevidljivi_krug(acTrans, "0").ObjectId}

                For Each id As ObjectId In krugovi
                    CType(acTrans.GetObject(id, OpenMode.ForWrite), Entity).XData = New ResultBuffer(
                        New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_POSTAVKE"),
                        New TypedValue(DxfCode.ExtendedDataReal, ESS_SKALA),
                        New TypedValue(DxfCode.ExtendedDataReal, ESS_D_ISKOPA),
                        New TypedValue(DxfCode.ExtendedDataInteger16, CShort(ESS_V_TEKSTA)),
                        New TypedValue(DxfCode.ExtendedDataInteger16, CShort(ESS_V_RO1_TEKSTA)),
                        New TypedValue(DxfCode.ExtendedDataInteger16, CShort(ESS_V_RO2_TEKSTA)),
                        New TypedValue(DxfCode.ExtendedDataInteger16, CShort(ESS_N_DULJINA)),
                        New TypedValue(DxfCode.ExtendedDataReal, CDbl(ESS_P_PAD)),
                        New TypedValue(DxfCode.ExtendedDataAsciiString, ESS_SIT),
                        New TypedValue(DxfCode.ExtendedDataInteger16, CShort(ESS_I_OKNA)),
                        New TypedValue(DxfCode.ExtendedDataInteger16, CShort(ESS_POINTER)),
                        New TypedValue(DxfCode.ExtendedDataInteger16, CShort(ESS_3D_TEREN)))
                Next
                acTrans.Commit()
            End Using
        End Using
    End Sub

    Private Function krugovi_postavki() As ObjectId()
        Dim filList(1) As TypedValue
        filList(0) = New TypedValue(DxfCode.Start, "Circle,")
        filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_POSTAVKE")
        Dim acPSR As PromptSelectionResult = Application.DocumentManager.MdiActiveDocument.Editor.SelectAll(New SelectionFilter(filList))
        If acPSR.Status <> PromptStatus.OK Then Return New ObjectId() {}
        Return acPSR.Value.GetObjectIds()
    End Function

#End Region

    ''' <summary>
    ''' The number of channels in the drawing: the channel numbers of the "ESScad_KANAL" circles (one, or
    ''' several joined by ';'), as the palette lists them.
    ''' </summary>
    Public Function provjera_kanala() As Integer
        Return brojevi_kanala().Count
    End Function

    ''' <summary>
    ''' Rollover: the ESScad data of the manhole under the cursor as the tool tip of the active editor.
    ''' </summary>
    Public Sub UKLJUCI_ROLLOVER()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        RemoveHandler ed.PointMonitor, AddressOf XDataToolTip.AppExtension.Editor_PointMonitorXData
        AddHandler ed.PointMonitor, AddressOf XDataToolTip.AppExtension.Editor_PointMonitorXData
    End Sub

    Public Sub GASI_ROLLOVER()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        RemoveHandler ed.PointMonitor, AddressOf XDataToolTip.AppExtension.Editor_PointMonitorXData
    End Sub

    ' Drawing that became current: its channels in the palette, the rollover on its editor, its settings.
    Public Sub document_fokus(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        On Error Resume Next
        ispuni_listview_kanalima()
    End Sub

    Public Sub document_fokus1(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        On Error Resume Next
        UKLJUCI_ROLLOVER()
    End Sub

    Public Sub document_fokus2(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        On Error Resume Next
        Pocetne_postavke()
    End Sub

    ''' <summary>
    ''' Static calculation of plastic pipes (palette Button18, picture essstaticki): the command of its own
    ''' plug-in, queued as essgt_sub and the other tools' subs queue theirs.
    ''' </summary>
    Sub staticki_sub()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("ESSSTATICKI" & Chr(32), True, False, False)
    End Sub

    ''' <summary>
    ''' Opens the drawing, which becomes the active document.
    ''' </summary>
    Public Sub OpenDocument(ByVal putanja As String, ByVal samo_za_citanje As Boolean)
        Application.DocumentManager.MdiActiveDocument = Application.DocumentManager.Open(putanja, samo_za_citanje)
    End Sub

    ''' <summary>
    ''' Makes the layer if it is missing and gives it the ACI colour boja.
    ''' </summary>
    Public Function kreiraj_lejer_sa_zadanom_bojom(ByVal ime_l As String, ByVal boja As Short)
        kreiraj_lejer(ime_l)
        Return promjena_boje_lejera(ime_l, Color.FromColorIndex(ColorMethod.ByAci, boja))
    End Function

End Module
