Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports ESSLTools
Imports System.Management
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports System.Math

Partial Module crtanje_uzduznog_module
    ''' <summary>
    ''' Recalculates the shaft levels between a picked KI/KU marker and its partner on the same
    ''' channel. The user first places the result interactively, and then the longitudinal profile
    ''' is redrawn. Stored values are exchanged through module-level fields.
    ''' </summary>
    Public Sub racunanje_kota1()
        ' Any runtime error moves on to the next statement; the pointer's numbers are checked
        ' before their CDbl or CInt. Likewise, the point-monitor removal and the
        ' rollover restore after the jig still execute if the jig raises an error.
        On Error Resume Next

        ' objektID_ro starts as a fixed layer name. It becomes the pair marker's layer only once a
        ' matching pair is accepted. The redraw at the end builds its pointer filter from whatever
        ' value it holds then.
        Dim objektID_ro As String
        Dim visina_kote_racunanje As Double
        objektID_ro = ("ESS_KANAL_1000")
        Dim bd_tacka_brojKanala As String
        ' Both are reset before any prompt. The redraw check at the end can therefore only see a
        ' value of identifikator_racunanje_kota set during this run, and rac_kota is 1 only if
        ' this run visited an element.
        rac_kota = 0
        identifikator_racunanje_kota = 0
        bd_tacka_brojKanala = "0"
        Dim SMER_KANALA As String
        ' The direction is kept twice: as text as read from a pointer, and as an integer. Both
        ' start at 8. A run that finds no pointer keeps them at 8.
        SMER_KANALA = "8"
        Dim smjer_kanala_integer As Integer
        ' smjer_kanala_integer is overwritten only inside the pointer loop, from field 6 of the
        ' pointer data.
        smjer_kanala_integer = 8
        Dim Scale_faktor_tacka_poligona As String
        Scale_faktor_tacka_poligona = "0"

        ' The unsuffixed variables hold fields 1 to 6 of the first marker's "_P" data, and the
        ' "_pair" twins hold the same fields of the second marker. Each starts as "0", so a buffer
        ' with fewer than six fields leaves the missing ones at "0".
        Dim bd_tacka_SMER_M As String
        Dim bd_tacka_SMER_M_pair As String
        Dim drugi_podatak_rac_kota_provjera As String
        Dim drugi_podatak_rac_kota_pair As String
        Dim bd_tacka_VISINAKOTE As String
        Dim bd_tacka_VISINAKOTE_pair As String
        Dim SMERKANALA_APL As String
        Dim SMERKANALA_APL_pair As String
        Dim broj_cifen As String
        Dim broj_cifen_pair As String
        Dim AFK_AFK2 As String
        Dim AFK_AFK2_PAIR As String
        Dim oznaka_kote As String

        bd_tacka_SMER_M = "0"
        drugi_podatak_rac_kota_provjera = "0"
        bd_tacka_VISINAKOTE = "0"
        SMERKANALA_APL = "0"
        broj_cifen = "0"
        AFK_AFK2 = "0"
        ' oznaka_kote is the label the second marker must carry. The "KN" default is always
        ' replaced once the first marker reads "KN" or "KU", and no later step is reached
        ' otherwise.
        oznaka_kote = "KN"
        bd_tacka_SMER_M_pair = "0"
        drugi_podatak_rac_kota_pair = "0"
        bd_tacka_VISINAKOTE_pair = "0"
        SMERKANALA_APL_pair = "0"
        broj_cifen_pair = "0"
        AFK_AFK2_PAIR = "0"

        ' These defaults, scale 1 and text height 0.1, are what the level routines and the jig
        ' work with when no pointer block matches. Only the pointer loop overwrites them.
        Dim SKALA_APL As Double
        SKALA_APL = 1
        visina_kote_racunanje = 0.1

        Dim VISINAKOTE_APL As String
        ' visinakote_KN_update stays 0 unless pointer field 1 is read.
        Dim visinakote_KN_update As Double
        ' tacka_objekta is a structure, so without a matching pointer it stays at the origin and
        ' is passed as such to the level routines.
        Dim tacka_objekta As Teigha.Geometry.Point3d

        ' Everything below works on the active document. Its database supplies the registered
        ' application table and the transaction that the level routines run inside.
        Dim doc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Teigha.DatabaseServices.Database = doc.Database

        ' The prompt text and reject message go to the command line unchanged, starting on a new
        ' line because of vbLf.
        Dim opts As New PromptEntityOptions(vbLf & "Oznacite KI/KU:")
        Dim objekat As Object
        Dim ed As Bricscad.EditorInput.Editor

        ed = doc.Editor
        opts.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        ' With exactMatch True, only BlockReference itself is accepted, not classes derived from
        ' it, so the cast further down holds for any accepted pick.
        opts.AddAllowedClass(GetType(Teigha.DatabaseServices.BlockReference), True)

        ' objekat is typed Object, so status and objectid below are resolved late at run time on
        ' the returned PromptEntityResult.
        objekat = ed.GetEntity(opts)

        ' Only an OK pick opens a transaction. Cancel, error and any other status leave the method
        ' before anything is read or written, and no redraw happens.
        Select Case objekat.status
            Case PromptStatus.OK
                ' ObjectId.GetObject, used for both marker picks, resolves through the top
                ' transaction, which is this one. Explicit Dispose calls before Exit Sub end it
                ' without Commit, and that rolls back whatever it holds.
                Using tr As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()

                    Dim bd_tacka As Teigha.DatabaseServices.Entity
                    bd_tacka = objekat.objectid.getobject(Teigha.DatabaseServices.OpenMode.ForRead)
                    If TypeOf bd_tacka Is Teigha.DatabaseServices.BlockReference Then
                        ' brojTackaBR supplies the first marker's insertion point. That point is
                        ' stored in pozicija_prvog and is the base position passed to every level
                        ' routine, in both walk directions.
                        Dim brojTackaBR As Teigha.DatabaseServices.BlockReference = CType(bd_tacka,
                                                                        Teigha.DatabaseServices.BlockReference)
                        lejer_v20 = bd_tacka.Layer

                        ' The table is opened for read. UpgradeOpen below is needed only when the
                        ' "_P" name is missing, so a repeated run on the same layer does not write
                        ' to the table.
                        Dim acRegAppTbl As Teigha.DatabaseServices.RegAppTable = CType(tr.GetObject(db.RegAppTableId,
                        Teigha.DatabaseServices.OpenMode.ForRead),
                        Teigha.DatabaseServices.RegAppTable)
                        ' Ako ne postoji, dodaj ga

                        If acRegAppTbl.Has(bd_tacka.Layer & "_P") = False Then
                            ' XData can only be attached under a registered application name.
                            ' Registering "<layer>_P" here means the lookup below and any later
                            ' writes under that name refer to an existing record.
                            acRegAppTbl.UpgradeOpen()
                            Dim acRegAppTblRec As New Teigha.DatabaseServices.RegAppTableRecord()
                            acRegAppTblRec.Name = bd_tacka.Layer & "_P"
                            ' AddNewlyCreatedDBObject hands the new record to this transaction. It
                            ' survives only if the transaction reaches its Commit, and every early
                            ' exit below discards it.
                            acRegAppTbl.Add(acRegAppTblRec) : tr.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                        End If

                        ' The first marker's data is read under its own layer name plus "_P". A
                        ' marker on layer "ESS_KANAL_1000", for example, is read under
                        ' "ESS_KANAL_1000_P".
                        Dim podaci_prvog_kola As Teigha.DatabaseServices.ResultBuffer
                        Dim br_po_boji_prvog As Integer
                        br_po_boji_prvog = 0
                        podaci_prvog_kola = bd_tacka.GetXDataForApplication(bd_tacka.Layer & "_P")

                        ' Without "_P" data the marker cannot be paired, so the transaction is
                        ' dropped uncommitted and the moving routine runs instead.
                        If podaci_prvog_kola Is Nothing Then
                            acRegAppTbl.Dispose()
                            tr.Dispose()
                            Ponovo_micanje_kota()

                            Exit Sub
                        End If

                        ' Fields are taken purely by position in the buffer, counted by
                        ' br_po_boji_prvog, and type codes are ignored. Every value is converted
                        ' to text, whatever its stored type.
                        For Each rb As Teigha.DatabaseServices.TypedValue In podaci_prvog_kola

                            ' Index 0 of an XData buffer is the registered application name, so
                            ' the stored fields start at index 1. Field 1 is the identifier
                            ' matched against the channel list. Field 2 is the KN/KU label. Field
                            ' 3 is the height.
                            If br_po_boji_prvog = 1 Then
                                bd_tacka_SMER_M = rb.Value.ToString
                            End If
                            If br_po_boji_prvog = 2 Then
                                drugi_podatak_rac_kota_provjera = rb.Value.ToString
                            End If
                            If br_po_boji_prvog = 3 Then
                                bd_tacka_VISINAKOTE = rb.Value.ToString
                            End If
                            If br_po_boji_prvog = 4 Then
                                ' Fields 4 to 6 are copied and normalized like the first three,
                                ' but only fields 1 to 3 decide anything further down.
                                SMERKANALA_APL = rb.Value.ToString
                            End If
                            If br_po_boji_prvog = 5 Then
                                broj_cifen = rb.Value.ToString
                            End If
                            If br_po_boji_prvog = 6 Then
                                AFK_AFK2 = rb.Value.ToString
                            End If
                            br_po_boji_prvog = br_po_boji_prvog + 1

                        Next

                        Dim test_za_decimalu As Double
                        test_za_decimalu = 0.6

                        ' 0.6 is formatted with the current culture, so its second character is
                        ' that culture's decimal separator. The stored fields are rewritten to use
                        ' it because CDbl also parses with the current culture. For example, under
                        ' a comma culture "12.5" becomes "12,5".
                        If Mid(test_za_decimalu.ToString, 2, 1) = "." Then
                            bd_tacka_SMER_M = bd_tacka_SMER_M.Replace(",", ".")
                            drugi_podatak_rac_kota_provjera = drugi_podatak_rac_kota_provjera.Replace(",", ".")
                            bd_tacka_VISINAKOTE = bd_tacka_VISINAKOTE.Replace(",", ".")
                            SMERKANALA_APL = SMERKANALA_APL.Replace(",", ".")
                            broj_cifen = broj_cifen.Replace(",", ".")
                            AFK_AFK2 = AFK_AFK2.Replace(",", ".")
                        End If
                        ' At most one of the two rewrites applies. Under a culture whose separator
                        ' is neither "." nor ",", the fields are left exactly as stored.
                        If Mid(test_za_decimalu.ToString, 2, 1) = "," Then
                            bd_tacka_SMER_M = bd_tacka_SMER_M.Replace(".", ",")
                            drugi_podatak_rac_kota_provjera = drugi_podatak_rac_kota_provjera.Replace(".", ",")
                            bd_tacka_VISINAKOTE = bd_tacka_VISINAKOTE.Replace(".", ",")
                            SMERKANALA_APL = SMERKANALA_APL.Replace(".", ",")
                            broj_cifen = broj_cifen.Replace(".", ",")
                            AFK_AFK2 = AFK_AFK2.Replace(".", ",")
                        End If
                        ' koja_kota is only the wording of the second prompt. The comparison
                        ' against the pair uses oznaka_kote.
                        Dim koja_kota As String
                        koja_kota = "KU (plava boja)"
                        ' The first marker's field 2 must be "KN" or "KU". For any other value the
                        ' user is not asked for a second marker, and the transaction commits with
                        ' only the possible application registration.
                        If drugi_podatak_rac_kota_provjera = "KN" Or drugi_podatak_rac_kota_provjera = "KU" Then
                            ' Picking a KN marker asks for its KU partner and vice versa.
                            ' oznaka_kote holds the label the second marker must carry.
                            If drugi_podatak_rac_kota_provjera = "KN" Then
                                oznaka_kote = "KU"
                                koja_kota = "KU (plava boja)"
                            Else
                                ' Picking a KU marker first asks for a partner worded "KI", but
                                ' the partner's stored label must still read "KN", because that is
                                ' what oznaka_kote holds.
                                oznaka_kote = "KN"
                                koja_kota = "KI (crvena boja)"
                            End If
                            ' The second prompt uses the same exact BlockReference filter and
                            ' reject message as the first.
                            Dim opts_pair As New PromptEntityOptions(vbLf & "Oznacite " & koja_kota & " :")
                            Dim objekat_pair As Object
                            Dim ed_pair As Bricscad.EditorInput.Editor

                            ed_pair = doc.Editor
                            opts_pair.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
                            opts_pair.AddAllowedClass(GetType(Teigha.DatabaseServices.BlockReference), True)

                            ' The second pick happens while the first transaction is still open.
                            ' The pair marker is therefore opened through the same transaction as
                            ' the first.
                            objekat_pair = ed_pair.GetEntity(opts_pair)

                            ' Only an OK pick of the pair continues. The other outcomes are
                            ' handled at the end of this Select Case.
                            Select Case objekat_pair.status
                                Case PromptStatus.OK
                                    Dim bd_tacka_pair As Teigha.DatabaseServices.Entity
                                    ' The pair is opened read-only. Nothing in this method writes
                                    ' to either marker.
                                    bd_tacka_pair = objekat_pair.objectid.getobject(Teigha.DatabaseServices.OpenMode.ForRead)
                                    If TypeOf bd_tacka_pair Is Teigha.DatabaseServices.BlockReference Then
                                        Dim brojTackaBR_pair As Teigha.DatabaseServices.BlockReference = CType(bd_tacka_pair,
                                                                                    Teigha.DatabaseServices.BlockReference)

                                        ' br_po_boji_drugog counts buffer positions for the pair
                                        ' exactly as br_po_boji_prvog did for the first marker, so
                                        ' field n means the same thing on both.
                                        Dim podaci_drugog_kola As Teigha.DatabaseServices.ResultBuffer

                                        Dim br_po_boji_drugog As Integer
                                        br_po_boji_drugog = 0

                                        ' The pair's data is read under the first marker's layer
                                        ' application, not the pair's own layer.
                                        podaci_drugog_kola = bd_tacka_pair.GetXDataForApplication(bd_tacka.Layer & "_P")

                                        If podaci_drugog_kola Is Nothing Or bd_tacka.Layer <> bd_tacka_pair.Layer Then
                                        End If

                                        For Each rb As Teigha.DatabaseServices.TypedValue In podaci_drugog_kola
                                            If br_po_boji_drugog = 1 Then
                                                bd_tacka_SMER_M_pair = rb.Value.ToString
                                            End If
                                            If br_po_boji_drugog = 2 Then
                                                drugi_podatak_rac_kota_pair = rb.Value.ToString
                                            End If
                                            If br_po_boji_drugog = 3 Then
                                                bd_tacka_VISINAKOTE_pair = rb.Value.ToString
                                            End If
                                            If br_po_boji_drugog = 4 Then
                                                SMERKANALA_APL_pair = rb.Value.ToString
                                            End If
                                            If br_po_boji_drugog = 5 Then
                                                broj_cifen_pair = rb.Value.ToString
                                            End If
                                            If br_po_boji_drugog = 6 Then
                                                AFK_AFK2_PAIR = rb.Value.ToString
                                            End If
                                            br_po_boji_drugog = br_po_boji_drugog + 1
                                        Next

                                        ' The pair's fields are normalized to the current decimal
                                        ' separator with the same 0.6 test, before they are
                                        ' compared with the first marker's fields.
                                        Dim test_za_decimalu_pair As Double
                                        test_za_decimalu_pair = 0.6

                                        If Mid(test_za_decimalu_pair.ToString, 2, 1) = "." Then
                                            bd_tacka_SMER_M_pair = bd_tacka_SMER_M_pair.Replace(",", ".")
                                            drugi_podatak_rac_kota_pair = drugi_podatak_rac_kota_pair.Replace(",", ".")
                                            bd_tacka_VISINAKOTE_pair = bd_tacka_VISINAKOTE_pair.Replace(",", ".")
                                            SMERKANALA_APL_pair = SMERKANALA_APL_pair.Replace(",", ".")
                                            broj_cifen_pair = broj_cifen_pair.Replace(",", ".")
                                            AFK_AFK2_PAIR = AFK_AFK2_PAIR.Replace(",", ".")
                                        End If
                                        If Mid(test_za_decimalu_pair.ToString, 2, 1) = "," Then
                                            bd_tacka_SMER_M_pair = bd_tacka_SMER_M_pair.Replace(".", ",")
                                            drugi_podatak_rac_kota_pair = drugi_podatak_rac_kota_pair.Replace(".", ",")
                                            bd_tacka_VISINAKOTE_pair = bd_tacka_VISINAKOTE_pair.Replace(".", ",")
                                            SMERKANALA_APL_pair = SMERKANALA_APL_pair.Replace(".", ",")
                                            broj_cifen_pair = broj_cifen_pair.Replace(".", ",")
                                            AFK_AFK2_PAIR = AFK_AFK2_PAIR.Replace(".", ",")
                                        End If

                                        ' A pair whose height field is "FIXEDFIRST" must be picked
                                        ' as the first marker instead. Disposing without Commit
                                        ' abandons the transaction, including the application
                                        ' record that may have been added above.
                                        If bd_tacka_VISINAKOTE_pair = "FIXEDFIRST" Then
                                            MsgBox("Kota uljeva račve je fiksna, potrebno je označiti prvo nju a zatim neku drugu kotu izljeva!", MsgBoxStyle.OkOnly, "ESScad")
                                            tr.Dispose()
                                            Exit Sub
                                        End If

                                        ' Work only proceeds when the pair carries the opposite
                                        ' label and a different field-1 identifier. Otherwise
                                        ' nothing is changed and the transaction still commits.
                                        If drugi_podatak_rac_kota_pair = oznaka_kote And bd_tacka_SMER_M <> bd_tacka_SMER_M_pair Then

                                            ' The expected label and both insertion points are
                                            ' placed in module-level fields before StartJig, so
                                            ' the placement step has this pick's values available.
                                            drugi_podatak_rac_kota = oznaka_kote
                                            ' Reset to 0 before the placement step. Only a
                                            ' placement that leaves it at 1 leads to recalculation
                                            ' of the shafts and to the profile redraw further
                                            ' down.
                                            identifikator_racunanje_kota = 0
                                            ' pozicija_racunanje_kota receives the pair marker's
                                            ' insertion point, and pozicija_prvog receives the
                                            ' first marker's.
                                            pozicija_racunanje_kota = brojTackaBR_pair.Position
                                            pozicija_prvog = brojTackaBR.Position
                                            ' From here on objektID_ro names the pair's layer. The
                                            ' redraw after the commit uses it to find the same
                                            ' pointer blocks again.
                                            objektID_ro = bd_tacka_pair.Layer

                                            Dim poljeID As Teigha.DatabaseServices.ObjectIdCollection
                                            Dim vrijednosti__block(2) As Teigha.DatabaseServices.TypedValue
                                            Dim selektovanje__block As Bricscad.EditorInput.SelectionFilter

                                            ' The collection starts empty, so if the selection
                                            ' below fails, the pointer loop has nothing to visit.
                                            poljeID = New Teigha.DatabaseServices.ObjectIdCollection
                                            ' The three filter entries must all match: an
                                            ' ESSO_POINTER block, carrying "<pair layer>_N" data,
                                            ' on the pair's layer.
                                            vrijednosti__block.SetValue(New Teigha.DatabaseServices.TypedValue(
                                            Teigha.DatabaseServices.DxfCode.BlockName, "ESSO_POINTER"), 0)
                                            vrijednosti__block.SetValue(New Teigha.DatabaseServices.TypedValue(
                                            Teigha.DatabaseServices.DxfCode.ExtendedDataRegAppName, bd_tacka_pair.Layer & "_N"), 1)
                                            vrijednosti__block.SetValue(New Teigha.DatabaseServices.TypedValue(
                                            Teigha.DatabaseServices.DxfCode.LayerName, bd_tacka_pair.Layer), 2)

                                            ' SelectAll applies the filter to the whole drawing
                                            ' without asking the user. Only blocks meeting all
                                            ' three conditions come back.
                                            selektovanje__block = New Bricscad.EditorInput.SelectionFilter(vrijednosti__block)
                                            Dim ed__block As Bricscad.EditorInput.Editor =
                                            Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                            Dim prsb__block As Bricscad.EditorInput.PromptSelectionResult = ed__block.SelectAll(
                                            selektovanje__block)
                                            ' When nothing matches, the pointer loop is skipped
                                            ' and the jig still runs. The height, scale, direction
                                            ' and point then keep their defaults from the top of
                                            ' the method, and vrati_tocku_uzduzni and
                                            ' tocka_pointera_GLOBAL keep whatever they held before
                                            ' this run.
                                            If prsb__block.Status <> PromptStatus.OK Then
                                            Else
                                                ' GetObjectIds copies the selected ids into a new
                                                ' collection, and the loop below iterates that
                                                ' collection.
                                                Dim sset_aa__block As Bricscad.EditorInput.SelectionSet = prsb__block.Value
                                                poljeID = New Teigha.DatabaseServices.ObjectIdCollection(sset_aa__block.GetObjectIds())

                                                ' Every matching pointer overwrites the point,
                                                ' height, scale and direction values. When several
                                                ' pointers exist, the last one read is what the jig
                                                ' and the level calculation receive.
                                                For Each id_polja_objekti As Object In poljeID

                                                    Dim bd_poligon As Teigha.DatabaseServices.Entity
                                                    ' Each pointer is opened read-only through the first
                                                    ' transaction.
                                                    bd_poligon = tr.GetObject(id_polja_objekti, Teigha.DatabaseServices.OpenMode.ForRead)

                                                    ' The BlockName entry in the filter means every
                                                    ' selected object is a block reference, so this cast
                                                    ' holds for each id.
                                                    Dim bl As Teigha.DatabaseServices.BlockReference = CType(bd_poligon,
                                                                                    Teigha.DatabaseServices.BlockReference)
                                                    ' The pointer's insertion point is copied into three
                                                    ' places: the local used as an argument to the level
                                                    ' routines, and the two module-level points.
                                                    tacka_objekta = bl.Position
                                                    tocka_pointera_GLOBAL = tacka_objekta

                                                    vrati_tocku_uzduzni = tacka_objekta

                                                    Dim br_po_boji As Integer
                                                    br_po_boji = 0
                                                    ' neispravan_broj is reset for each pointer and
                                                    ' collects every failed IsNumeric test in that
                                                    ' pointer's buffer. Any CDbl error is passed over by
                                                    ' On Error Resume Next, so the test after the loop
                                                    ' decides whether the run continues.
                                                    Dim neispravan_broj As Boolean = False
                                                    Dim wblResultBuffer1 As Teigha.DatabaseServices.ResultBuffer
                                                    ' The buffer is read under the first marker's layer
                                                    ' name plus "_N", while the selection filter used
                                                    ' the pair's layer.
                                                    wblResultBuffer1 = bd_poligon.GetXDataForApplication(bd_tacka.Layer & "_N")

                                                    ' A pointer without this data ends the method before
                                                    ' the jig. The transaction is disposed uncommitted,
                                                    ' so an application registration made above is
                                                    ' discarded as well.
                                                    If wblResultBuffer1 Is Nothing Then
                                                        tr.Dispose()
                                                        Exit Sub
                                                    End If

                                                    ' Field 1 is the level height, field 2 the scale,
                                                    ' field 3 the text height and field 6 the direction.
                                                    ' Field 4 is not used here.
                                                    For Each rb As Teigha.DatabaseServices.TypedValue In wblResultBuffer1

                                                        ' Field 1 is stored both as a Double for the level
                                                        ' routines and as text in VISINA_KOTE_P_GLOBAL. CDbl
                                                        ' uses the current culture, so a value such as
                                                        ' "12.5" parses as 12.5 only under a culture whose
                                                        ' decimal separator is ".".
                                                        If br_po_boji = 1 Then
                                                            If Not IsNumeric(rb.Value.ToString) Then neispravan_broj = True
                                                            visinakote_KN_update = CDbl(rb.Value.ToString)
                                                            VISINA_KOTE_P_GLOBAL = CStr((visinakote_KN_update))

                                                        End If
                                                        If br_po_boji = 2 Then
                                                            If Not IsNumeric(rb.Value.ToString) Then neispravan_broj = True
                                                            ' skala_racunanje is a module-level copy of the
                                                            ' scale. SKALA_APL holds the same value locally.
                                                            SKALA_APL = CDbl(rb.Value.ToString)
                                                            skala_racunanje = SKALA_APL
                                                        End If
                                                        ' The text height is normalized to the current
                                                        ' decimal separator before CDbl, the same way as the
                                                        ' marker fields.
                                                        If br_po_boji = 3 Then
                                                            VISINAKOTE_APL = rb.Value.ToString
                                                            Dim testbroj As Double
                                                            testbroj = 0.6
                                                            If Mid(testbroj.ToString, 2, 1) = "," Then
                                                                VISINAKOTE_APL = VISINAKOTE_APL.Replace(".", ",")
                                                            End If
                                                            ' The second test reads test_za_decimalu_pair, which
                                                            ' also holds 0.6. It therefore selects the same
                                                            ' culture case that testbroj would.
                                                            If Mid(test_za_decimalu_pair.ToString, 2, 1) = "." Then
                                                                VISINAKOTE_APL = VISINAKOTE_APL.Replace(",", ".")
                                                            End If
                                                            ' The IsNumeric test runs on the normalized text, so
                                                            ' "0,25" under a comma culture passes and becomes
                                                            ' 0.25.
                                                            If Not IsNumeric(VISINAKOTE_APL) Then neispravan_broj = True
                                                            visina_kote_racunanje = CDbl(VISINAKOTE_APL)
                                                        End If
                                                        ' Field 5 is copied as text only. Field 6 is checked
                                                        ' and converted after the loop.
                                                        If br_po_boji = 5 Then
                                                            Scale_faktor_tacka_poligona = rb.Value.ToString
                                                        End If
                                                        If br_po_boji = 6 Then
                                                            SMER_KANALA = rb.Value.ToString
                                                        End If
                                                        br_po_boji = br_po_boji + 1
                                                    Next

                                                    ' An empty or "0" direction falls back to 8, the
                                                    ' same default the variable starts with.
                                                    If SMER_KANALA = "" Or SMER_KANALA = "0" Then
                                                        ' Both "" and "0" yield 8. An absent field 6 also
                                                        ' yields 8, because SMER_KANALA then keeps its
                                                        ' initial "8" or the previous pointer's value.
                                                        smjer_kanala_integer = 8
                                                    Else
                                                        ' CInt rounds rather than truncates, and halves go
                                                        ' to the even integer: "7.6" gives 8 and "8.5" gives
                                                        ' 8.
                                                        If Not IsNumeric(SMER_KANALA) Then neispravan_broj = True
                                                        smjer_kanala_integer = CInt(SMER_KANALA)
                                                    End If

                                                    ' One bad field in any pointer aborts the whole
                                                    ' method after the message. The transaction is
                                                    ' disposed uncommitted, and the jig never starts.
                                                    If neispravan_broj Then
                                                        MsgBox("Podaci pointera kote nisu ispravni brojevi!", MsgBoxStyle.OkOnly, "ESScad")
                                                        tr.Dispose()
                                                        Exit Sub
                                                    End If

                                                Next
                                            End If

                                            ' Rollover is switched off and the point monitor is
                                            ' attached only while the jig runs. Both are restored
                                            ' right after StartJig returns.
                                            GASI_ROLLOVER()

                                            ' The handler is attached to the active document's
                                            ' editor, which here is the same editor that took both
                                            ' picks.
                                            AddHandler Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.PointMonitor,
                                                New Bricscad.EditorInput.PointMonitorEventHandler(AddressOf micanje_kota_monitor.OnPointMonitor)

                                            ' The placement runs inside StartJig. Whether it was
                                            ' accepted is read afterwards only from
                                            ' identifikator_racunanje_kota, which was reset to 0
                                            ' just before.
                                            Dim new_jigger As New racunanje_kota_draw_jig
                                            new_jigger.StartJig()

                                            ' A new delegate for the same method compares equal to
                                            ' the one added, so this removes the handler attached
                                            ' before the jig.
                                            RemoveHandler Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.PointMonitor,
                                                New Bricscad.EditorInput.PointMonitorEventHandler(AddressOf micanje_kota_monitor.OnPointMonitor)

                                            UKLJUCI_ROLLOVER()

                                            ' wblResultBufferUZOD is declared outside the If and
                                            ' refilled for each channel record found below.
                                            Dim wblResultBufferUZOD As Teigha.DatabaseServices.ResultBuffer
                                            ' When the placement does not leave the flag at 1, no
                                            ' level is recalculated. The transaction still
                                            ' commits, keeping only a possible "_P" registration,
                                            ' and the redraw after the Using block is skipped.
                                            If identifikator_racunanje_kota = 1 Then
                                                Dim brojkanala As String
                                                ' The channel number is the layer name minus its
                                                ' first ten characters. For example,
                                                ' "ESS_KANAL_1000" has 14 characters, so Right takes
                                                ' 4 and gives "1000". That number selects the
                                                ' "ESScad_KANAL<number>" application below.
                                                brojkanala = Right(bd_tacka_pair.Layer, bd_tacka_pair.Layer.Length - 10)
                                                ' brojkanala_ku and c_uzduznog_br_kanala are
                                                ' module-level copies of the channel number. A layer
                                                ' name of exactly ten characters yields an empty
                                                ' number, and the record filter then asks for plain
                                                ' "ESScad_KANAL".
                                                brojkanala_ku = brojkanala
                                                c_uzduznog_br_kanala = brojkanala

                                                bd_tacka_brojKanala = bd_tacka_pair.Layer

                                                Dim poljeID_UZOD As Teigha.DatabaseServices.ObjectIdCollection
                                                Dim vrijednosti_UZOD(2) As Teigha.DatabaseServices.TypedValue
                                                Dim selektovanje_UZOD As Bricscad.EditorInput.SelectionFilter

                                                ' DxfCode.Start filters by entity type,
                                                ' DxfCode.ExtendedDataRegAppName requires data under
                                                ' the named application, and LayerName fixes the
                                                ' layer. All three must match.
                                                poljeID_UZOD = New Teigha.DatabaseServices.ObjectIdCollection
                                                ' Channel records are circles on layer "ESS_RO" that
                                                ' carry data for this channel's
                                                ' "ESScad_KANAL<number>" application.
                                                vrijednosti_UZOD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                Teigha.DatabaseServices.DxfCode.Start, "Circle,"), 0)
                                                vrijednosti_UZOD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                Teigha.DatabaseServices.DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & brojkanala), 1)
                                                vrijednosti_UZOD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                Teigha.DatabaseServices.DxfCode.LayerName, "ESS_RO"), 2)

                                                ' This filter is independent of the marker layers.
                                                ' Only the channel number taken from the pair's
                                                ' layer links the record to the markers.
                                                selektovanje_UZOD = New Bricscad.EditorInput.SelectionFilter(vrijednosti_UZOD)
                                                Dim ed_UZOD As Bricscad.EditorInput.Editor =
                                                Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim prsb_UZOD As Bricscad.EditorInput.PromptSelectionResult = ed_UZOD.SelectAll(
                                                selektovanje_UZOD)
                                                ' When no channel record exists, nothing is
                                                ' recalculated, and the transaction still commits
                                                ' after the placement.
                                                If prsb_UZOD.Status <> PromptStatus.OK Then
                                                Else
                                                    Dim sset_aa_UZOD As Bricscad.EditorInput.SelectionSet = prsb_UZOD.Value
                                                    poljeID_UZOD = New Teigha.DatabaseServices.ObjectIdCollection(sset_aa_UZOD.GetObjectIds())

                                                    ' RO_OBRADA_JSON is cleared once before the loop,
                                                    ' not per record. A record whose buffer lacks field
                                                    ' 1 is therefore processed with the previous
                                                    ' record's list.
                                                    Dim RO_OBRADA_JSON As String
                                                    RO_OBRADA_JSON = ""
                                                    ' Each matching record is processed in full. With
                                                    ' two records on the same channel, the lists are
                                                    ' rebuilt and the range is recalculated twice, in
                                                    ' selection order.
                                                    For Each id_objekta_UZ As Object In poljeID_UZOD

                                                        Dim BB_UZ As Teigha.DatabaseServices.Entity
                                                        BB_UZ = tr.GetObject(id_objekta_UZ, Teigha.DatabaseServices.OpenMode.ForRead)
                                                        Dim brojac_UZ As Integer
                                                        brojac_UZ = 0
                                                        wblResultBufferUZOD = BB_UZ.GetXDataForApplication("ESScad_KANAL" & brojkanala)
                                                        ' A record without data ends the method, and the
                                                        ' transaction is disposed uncommitted. Any changes
                                                        ' the level routines already made for earlier
                                                        ' records in this transaction are discarded along
                                                        ' with it.
                                                        If wblResultBufferUZOD Is Nothing Then
                                                            tr.Dispose()
                                                            Exit Sub
                                                        End If

                                                        ' Only field 1, the element list, is taken from the
                                                        ' record.
                                                        For Each rb As Teigha.DatabaseServices.TypedValue In wblResultBufferUZOD

                                                            If brojac_UZ = 1 Then
                                                                RO_OBRADA_JSON = rb.Value.ToString
                                                            End If
                                                            brojac_UZ = brojac_UZ + 1
                                                        Next

                                                        ' The positions are reset for each record, so one
                                                        ' record's match cannot leak into the next.
                                                        Dim testpoz As Integer = 0
                                                        Dim testpoz1 As Integer = 0
                                                        Dim indeks As Integer = 0
                                                        Dim test_poz_pocetak As Integer = 0
                                                        Dim test_poz_kraj As Integer = 0
                                                        ' Field 1 of the channel record is a
                                                        ' semicolon-separated list of element identifiers.
                                                        ' Each marker's field 1 is matched against it as
                                                        ' exact text. A value that never occurs leaves its
                                                        ' position at 0. A value that occurs more than once
                                                        ' keeps its last position.
                                                        Dim elements() As String = RO_OBRADA_JSON.Split(";")
                                                        ' Split always returns at least one element. An
                                                        ' empty list gives a single "", UBound is 0, both
                                                        ' positions stay 0, and the reverse branch below
                                                        ' then loops zero times.
                                                        For brojac_blok As Integer = 0 To UBound(elements)
                                                            ' If the first marker's identifier is not in the
                                                            ' list, testpoz stays 0. With the pair at 2, the
                                                            ' forward branch then visits indices 1 and 2 as if
                                                            ' the first marker stood at 0.
                                                            If elements(brojac_blok) = bd_tacka_SMER_M Then
                                                                testpoz = brojac_blok
                                                            End If
                                                            If elements(brojac_blok) = bd_tacka_SMER_M_pair Then
                                                                testpoz1 = brojac_blok
                                                            End If

                                                        Next

                                                        ' Both directions visit the elements strictly
                                                        ' between the two markers, plus the pair marker's
                                                        ' own position, but never the first marker's. For
                                                        ' the list "A;R1;R2;B" with the first marker at 0
                                                        ' and the pair at 3, indices 1..3 are visited.
                                                        If testpoz < testpoz1 Then
                                                            ' In this branch the pair lies later in the list, so
                                                            ' the walk ends on the pair's own element.
                                                            test_poz_pocetak = testpoz
                                                            test_poz_kraj = testpoz1
                                                            ' The three lists are rebuilt from the same record
                                                            ' and layer before any element in the range is
                                                            ' recalculated.
                                                            napuni_listu_sa_kotama_object_id(RO_OBRADA_JSON, bd_tacka.Layer)
                                                            stavi_u_listu_okna(RO_OBRADA_JSON, bd_tacka.Layer)
                                                            stavi_u_listu_TEKST_RO1(RO_OBRADA_JSON, bd_tacka.Layer)
                                                            ' Indices run upward from just after the first
                                                            ' marker to the pair inclusive. The pair's element
                                                            ' is therefore the last one visited.
                                                            For brojac_blok As Integer = test_poz_pocetak + 1 To test_poz_kraj

                                                                ' rac_kota starts at 0 on every run and becomes 1
                                                                ' once any element in the range is visited.
                                                                rac_kota = 1

                                                                ' Only entries starting with "R" are recalculated.
                                                                ' Every other entry in the range is skipped,
                                                                ' although rac_kota is still set.
                                                                If Left(elements(brojac_blok), 1) = "R" Then
                                                                    Dim VRH_DNO_KOTA As String
                                                                    ' Here the element sits at the pair marker's own
                                                                    ' position, so VRH_DNO_KOTA is "DA". Only the level
                                                                    ' named by oznaka_kote is recalculated there. Every
                                                                    ' other "R" element gets the nivelete, uljeva and
                                                                    ' dna levels all recalculated.
                                                                    If brojac_blok = test_poz_kraj Then
                                                                        VRH_DNO_KOTA = "NE"
                                                                        If brojac_blok = test_poz_kraj Then
                                                                            VRH_DNO_KOTA = "DA"
                                                                        End If
                                                                        ' For example, picking a KN marker first sets
                                                                        ' oznaka_kote to "KU". The pair's own "R" element
                                                                        ' then gets only racunanje_kote_uljeva_object_id,
                                                                        ' and never the dna routine.
                                                                        If oznaka_kote = "KN" Then
                                                                            ' "PRVI" marks the walk that starts from the first
                                                                            ' marker's side. Element positions and layer are
                                                                            ' those of the first marker.
                                                                            racunanje_kote_nivilete_object_id(elements(brojac_blok), bd_tacka.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta,
                                                                            visinakote_KN_update, "PRVI", VRH_DNO_KOTA, brojac_blok)
                                                                        End If
                                                                        ' All level calls take the same argument order:
                                                                        ' element identifier, layer, vrati_pad_micanje_kota,
                                                                        ' the first marker's insertion point, the text
                                                                        ' height, the pointer point, the pointer level, the
                                                                        ' direction tag, the end-point tag, and the
                                                                        ' element's index in the list.
                                                                        If oznaka_kote = "KU" Then
                                                                            racunanje_kote_uljeva_object_id(elements(brojac_blok), bd_tacka.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta,
                                                                            visinakote_KN_update, "PRVI", VRH_DNO_KOTA, brojac_blok)
                                                                        End If

                                                                    Else
                                                                        ' This branch excludes test_poz_kraj, so the test
                                                                        ' below never succeeds and VRH_DNO_KOTA is always
                                                                        ' "NE" here.
                                                                        VRH_DNO_KOTA = "NE"
                                                                        If brojac_blok = test_poz_kraj Then
                                                                            VRH_DNO_KOTA = "DA"
                                                                        End If
                                                                        ' For each intermediate "R" element the three levels
                                                                        ' are recalculated in a fixed order: nivelete, then
                                                                        ' uljeva, then dna. Elements are handled in
                                                                        ' increasing index order.
                                                                        racunanje_kote_nivilete_object_id(elements(brojac_blok), bd_tacka.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta, visinakote_KN_update, "PRVI", VRH_DNO_KOTA, brojac_blok)
                                                                        racunanje_kote_uljeva_object_id(elements(brojac_blok), bd_tacka.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta, visinakote_KN_update, "PRVI", VRH_DNO_KOTA, brojac_blok)
                                                                        racunanje_kote_dna_object_id(elements(brojac_blok), bd_tacka.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta, visinakote_KN_update, "PRVI", VRH_DNO_KOTA, brojac_blok)
                                                                    End If

                                                                End If
                                                            Next

                                                        Else
                                                            ' The positions are swapped so that the loop below
                                                            ' can still count upward, now starting at the pair.
                                                            test_poz_pocetak = testpoz1
                                                            test_poz_kraj = testpoz
                                                            ' The three lists are rebuilt with the first
                                                            ' marker's layer in this branch too, although the
                                                            ' level calls below receive the pair's layer.
                                                            napuni_listu_sa_kotama_object_id(RO_OBRADA_JSON, bd_tacka.Layer)
                                                            stavi_u_listu_okna(RO_OBRADA_JSON, bd_tacka.Layer)
                                                            stavi_u_listu_TEKST_RO1(RO_OBRADA_JSON, bd_tacka.Layer)

                                                            ' This is the reverse case. The pair sits earlier in
                                                            ' the list, so the walk runs from the pair up to
                                                            ' just before the first marker. With the pair at 0
                                                            ' and the first marker at 3, indices 0..2 are
                                                            ' visited. If both positions are equal, this branch
                                                            ' is taken and the loop runs zero times.
                                                            For brojac_blok As Integer = test_poz_pocetak To test_poz_kraj - 1

                                                                rac_kota = 1

                                                                If Left(elements(brojac_blok), 1) = "R" Then
                                                                    Dim VRH_DNO_KOTA As String

                                                                    ' Here test_poz_pocetak is the pair's position, so
                                                                    ' "DA" again marks the pair marker's own element, as
                                                                    ' it does in the forward branch.
                                                                    If test_poz_pocetak = brojac_blok Then
                                                                        VRH_DNO_KOTA = "NE"
                                                                        If brojac_blok = test_poz_pocetak Then
                                                                            VRH_DNO_KOTA = "DA"
                                                                        End If

                                                                        ' The label mapping is the same as in the forward
                                                                        ' branch: "KN" recalculates only nivelete at the
                                                                        ' pair's element, and "KU" only uljeva.
                                                                        If oznaka_kote = "KN" Then
                                                                            ' "DRUGI" marks the reverse walk. These calls
                                                                            ' receive the pair marker's layer, while the base
                                                                            ' point is still the first marker's position.
                                                                            racunanje_kote_nivilete_object_id(elements(brojac_blok), bd_tacka_pair.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta,
                                                                            visinakote_KN_update, "DRUGI", VRH_DNO_KOTA, brojac_blok)
                                                                        End If
                                                                        ' In this direction the pair's element is the first
                                                                        ' one visited rather than the last.
                                                                        If oznaka_kote = "KU" Then
                                                                            racunanje_kote_uljeva_object_id(elements(brojac_blok), bd_tacka_pair.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta,
                                                                            visinakote_KN_update, "DRUGI", VRH_DNO_KOTA, brojac_blok)
                                                                        End If

                                                                    Else
                                                                        ' test_poz_pocetak is excluded by this branch, so
                                                                        ' the test below never succeeds and VRH_DNO_KOTA is
                                                                        ' always "NE".
                                                                        VRH_DNO_KOTA = "NE"
                                                                        If brojac_blok = test_poz_pocetak Then
                                                                            VRH_DNO_KOTA = "DA"
                                                                        End If
                                                                        ' Intermediate elements again get nivelete, uljeva
                                                                        ' and dna in that order, with the "DRUGI" tag and
                                                                        ' the pair's layer.
                                                                        racunanje_kote_nivilete_object_id(elements(brojac_blok), bd_tacka_pair.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta, visinakote_KN_update, "DRUGI", VRH_DNO_KOTA, brojac_blok)
                                                                        racunanje_kote_uljeva_object_id(elements(brojac_blok), bd_tacka_pair.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta, visinakote_KN_update, "DRUGI", VRH_DNO_KOTA, brojac_blok)
                                                                        racunanje_kote_dna_object_id(elements(brojac_blok), bd_tacka_pair.Layer,
                                                                            vrati_pad_micanje_kota, brojTackaBR.Position, visina_kote_racunanje, tacka_objekta, visinakote_KN_update, "DRUGI", VRH_DNO_KOTA, brojac_blok)
                                                                    End If

                                                                End If
                                                            Next

                                                        End If

                                                    Next
                                                End If
                                            End If

                                        End If

                                    End If
                                ' Leaving from inside the Using disposes the transaction without
                                ' Commit, so a "_P" registration made for the first marker is
                                ' dropped, and no redraw follows.
                                Case PromptStatus.Cancel
                                    Exit Sub
                                Case PromptStatus.Error
                                    Exit Sub
                                Case Else
                                    Exit Sub
                            End Select
                        End If
                    End If
                    ' Changes made by the level routines inside this transaction are kept only
                    ' through this Commit. The early exits above leave the transaction
                    ' uncommitted.
                    tr.Commit()
                    ' Dispose after Commit only ends the transaction. The End Using that follows
                    ' disposes it again.
                    tr.Dispose()
                End Using

            ' These exits happen before any transaction was opened, so nothing in the drawing has
            ' changed.
            Case PromptStatus.Cancel
                Exit Sub
            Case PromptStatus.Error
                Exit Sub
            Case Else
                Exit Sub
        End Select

        ' The redraw runs only when v19_farbaj_uzduzni is 0 and the placement was accepted. It
        ' uses a separate transaction, opened after the recalculation has been committed.
        If v19_farbaj_uzduzni = 0 Then
            If identifikator_racunanje_kota = 1 Then
                ' The active document is fetched again, and the redraw works in a new transaction,
                ' separate from the committed recalculation.
                Dim doc_UZOD As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                Dim db_UZOD As Teigha.DatabaseServices.Database = doc_UZOD.Database

                ' The redraw reads committed state, so the levels written above are already in the
                ' database when the pointers are read again.
                Using tr_UZOD As Teigha.DatabaseServices.Transaction =
                db_UZOD.TransactionManager.StartTransaction

                    Dim poljeID_UZOD As Teigha.DatabaseServices.ObjectIdCollection
                    Dim vrijednosti_UZOD(2) As Teigha.DatabaseServices.TypedValue
                    Dim selektovanje_UZOD As Bricscad.EditorInput.SelectionFilter

                    poljeID_UZOD = New Teigha.DatabaseServices.ObjectIdCollection
                    ' The filter has the same shape as the one before the jig, so the same pointer
                    ' blocks on the pair's layer are found.
                    vrijednosti_UZOD.SetValue(New Teigha.DatabaseServices.TypedValue(
                    Teigha.DatabaseServices.DxfCode.BlockName, "ESSO_POINTER"), 0)
                    ' objektID_ro holds the pair marker's layer once the pair was accepted, so the
                    ' same pointer blocks are found again.
                    vrijednosti_UZOD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                            Teigha.DatabaseServices.DxfCode.ExtendedDataRegAppName, objektID_ro & "_N"), 1)
                    vrijednosti_UZOD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                            Teigha.DatabaseServices.DxfCode.LayerName, objektID_ro), 2)

                    selektovanje_UZOD = New Bricscad.EditorInput.SelectionFilter(vrijednosti_UZOD)
                    Dim ed_UZOD As Bricscad.EditorInput.Editor =
                    Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    Dim prsb_UZOD As Bricscad.EditorInput.PromptSelectionResult = ed_UZOD.SelectAll(
                    selektovanje_UZOD)
                    ' When no pointer matches, nothing is erased or drawn, and the empty
                    ' transaction commits.
                    If prsb_UZOD.Status <> PromptStatus.OK Then
                    Else
                        Dim sset_aa_UZOD As Bricscad.EditorInput.SelectionSet = prsb_UZOD.Value
                        poljeID_UZOD = New Teigha.DatabaseServices.ObjectIdCollection(sset_aa_UZOD.GetObjectIds())


                        ' Every matching pointer triggers its own erase and redraw, in selection
                        ' order.
                        For Each id_objekta_UZ As Object In poljeID_UZOD

                            Dim BB_UZ As Teigha.DatabaseServices.Entity
                            ' The pointer is only read here. The erase and draw routines receive
                            ' the layer name and the parsed values, not this object.
                            BB_UZ = tr_UZOD.GetObject(id_objekta_UZ, Teigha.DatabaseServices.OpenMode.ForRead)
                            Dim blok_UZ As Teigha.DatabaseServices.BlockReference = CType(BB_UZ,
                                                Teigha.DatabaseServices.BlockReference)
                            ' These defaults match the ones used before the jig (menu path "3",
                            ' arrow 8, height "0.1", scale "1"). They are reset for each pointer,
                            ' so one pointer's values cannot carry over to the next.
                            Dim MENI_PATH As String
                            MENI_PATH = "3"

                            Dim wblResultBufferUZOD As Teigha.DatabaseServices.ResultBuffer

                            Dim brojac_UZ As Integer
                            brojac_UZ = 0
                            Dim StrelicaKote As Integer
                            StrelicaKote = 8
                            Dim vrijednost_BROJA_LAYERA As String
                            Dim BROJ_C As String
                            Dim VISINA_K As String
                            Dim SKALAA As String
                            vrijednost_BROJA_LAYERA = "0"
                            BROJ_C = "0"
                            VISINA_K = "0.1"
                            SKALAA = "1"

                            ' Here the data is read under the same layer name the filter used,
                            ' objektID_ro plus "_N".
                            wblResultBufferUZOD = BB_UZ.GetXDataForApplication(objektID_ro & "_N")
                            ' A pointer without "_N" data ends the redraw, and its transaction is
                            ' abandoned without Commit.
                            If wblResultBufferUZOD Is Nothing Then
                                tr_UZOD.Dispose()
                                Exit Sub
                            End If

                            For Each rb As Teigha.DatabaseServices.TypedValue In wblResultBufferUZOD

                                ' The fields are again taken by position: 2 is the scale, 3 the
                                ' text height, 5 the menu path and 6 the arrow direction.
                                If brojac_UZ = 1 Then
                                    vrijednost_BROJA_LAYERA = rb.Value.ToString
                                End If
                                If brojac_UZ = 2 Then
                                    ' The scale is parsed with CDbl and stored back as text in the
                                    ' current culture's format.
                                    SKALAA = CDbl(rb.Value.ToString)
                                End If
                                ' The height is normalized to the current decimal separator but
                                ' stays text, and it is passed on as text.
                                If brojac_UZ = 3 Then
                                    VISINA_K = rb.Value.ToString
                                    Dim test_za_decimalu_skoro_update As Double
                                    test_za_decimalu_skoro_update = 0.6
                                    If Mid(test_za_decimalu_skoro_update.ToString, 2, 1) = "," Then
                                        VISINA_K = VISINA_K.Replace(".", ",")
                                    End If
                                    If Mid(test_za_decimalu_skoro_update.ToString, 2, 1) = "." Then
                                        VISINA_K = VISINA_K.Replace(",", ".")
                                    End If

                                End If
                                ' Field 5 is parsed as a number and kept as text in MENI_PATH. The
                                ' default "3" stays when the field is absent.
                                If brojac_UZ = 5 Then
                                    MENI_PATH = CDbl(rb.Value.ToString)
                                End If
                                ' BROJ_C keeps "0" when field 6 is absent, and the arrow then
                                ' falls back to 8.
                                If brojac_UZ = 6 Then
                                    BROJ_C = rb.Value.ToString
                                End If
                                brojac_UZ = brojac_UZ + 1

                            Next

                            ' An empty or "0" arrow direction falls back to 8.
                            If BROJ_C = "" Or BROJ_C = "0" Then
                                StrelicaKote = 8
                            Else
                                ' Unlike the earlier direction, this has no IsNumeric test. A
                                ' non-numeric value raises an error in CInt, On Error Resume Next
                                ' skips the assignment, and StrelicaKote stays 8.
                                StrelicaKote = CInt(BROJ_C)
                            End If
                            ' The global point is set from this pointer before its right part is
                            ' erased and the profile is redrawn. Each pointer found repeats the
                            ' erase and redraw.
                            vrati_tocku_uzduzni = blok_UZ.Position
                            ' The right part of the profile for this layer is erased before it is
                            ' drawn again, so each pointer's pass replaces what the previous one
                            ' drew.
                            brisi_desni_dio_uzduznog(objektID_ro)
                            ' The scale, height and menu path go in as text, and the arrow
                            ' direction as an integer.
                            farbaj_uzduzni_racunanje_kota(objektID_ro, SKALAA, VISINA_K, MENI_PATH, StrelicaKote)

                        Next
                    End If
                    ' Commit keeps the erase and redraw. A pointer without "_N" data leaves
                    ' earlier in the loop, and its transaction is then disposed without this
                    ' Commit.
                    tr_UZOD.Commit()
                    tr_UZOD.Dispose()

                End Using

            End If
        End If
    End Sub
End Module
