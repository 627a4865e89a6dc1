' Asks the user for two block references on the same layer whose layer-named "_P" xdata mark them
' as a KN/KU pair, and normalizes the texts read from them to the current culture's decimal
' separator. Once the pair is accepted, it finds the ESSO_POINTER block of that layer through its
' "_N" xdata and takes a base point, height, scale, step value and color from it. It then runs a
' drag jig with a point monitor attached. Only if a module flag has been set to 1 during that jig
' does it read the ";"-separated label list stored on the matching ESS_RO circle and recalculate
' each "R" entry lying between the two picked labels. When v19_farbaj_uzduzni is 0, a second
' transaction then repaints the profile once per matching pointer, with data passed to the called
' routines through module-level variables.
Imports System.Windows.Forms
Imports BCAD = Bricscad.ApplicationServices
Imports BG = Teigha.Geometry
Imports BDB = Teigha.DatabaseServices
Imports BR = Teigha.Runtime
Imports BEI = Bricscad.EditorInput
Imports Newtonsoft.Json
Imports System.Management

Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' Changes made through the first transaction Tl, including a newly registered application
    ''' name, are kept only on the path that reaches Commit. Every earlier exit disposes Tl without
    ''' committing, either explicitly or by leaving the Using block.
    ''' </summary>
    Sub racunanje_kota()

        ' Any run-time error skips only the failing statement. The pointer's numbers are checked
        ' before they are converted; the defaults set below are what later steps use when xdata
        ' is missing.
        On Error Resume Next

        ' Clears any error number left from an earlier call, so the On Error Resume Next state
        ' starts from zero.
        Err.Number = 0

        ' Both module flags are reset on every call. identifikator_racunanje_kota must become 1
        ' again during this run for the recalculation and repaint parts to execute, and rac_kota
        ' becomes 1 only once the recalculation loop runs.
        rac_kota = 0
        identifikator_racunanje_kota = 0
        ' Layer name used by the repaint search at the end. It is replaced by the second block's
        ' layer when the pair is accepted.
        Dim brojkanal_poziv_funkcije As String = "ESS_KANAL_1000"

        Dim promenljivi_tekst As String = "0"
        Dim uzduzni_i_ru_uvecaj_rotiraj_boja As String = "8"
        Dim uzduzni_i_ru_uvecaj_rotiraj_boja_integer As Integer = 8
        Dim uzduzni_i_ru_uvecaj_rotiraj As String = "0"
        Dim slova_nazad_kote_dna_P As String = "0"
        Dim oznaka_slova_nazad_kote_dna_P As String = "0"
        Dim slova_od_kote_nivo_P As String = "0"
        Dim slova_od_kote_nivo_N As String = "0"
        Dim oznaka_slova_od_kote_nivo_P As String = "0"
        Dim oznaka_slova_od_kote_nivo_N As String = "0"
        Dim slova_nazad_kote_nivo_P As String = "0"
        Dim slova_nazad_kote_nivo_N As String = "0"
        Dim oznaka_slova_nazad_kote_nivo_P As String = "0"
        Dim oznaka_slova_nazad_kote_nivo_N As String = "0"
        Dim slova_nazad_kote_uljeva_P As String = "0"
        Dim slova_nazad_kote_uljeva_N As String = "0"
        Dim oznaka_slova_nazad_kote_uljeva_P As String = "0"
        Dim oznaka_slova_nazad_kote_uljeva_N As String = "0"
        Dim drugi_podatak_lokalni As String = "KN"
        Dim promenljivi_tekst_nanosa As Double = 1
        Dim VISINA_KOTE_P_racunanje As Double
        Dim tocka_kanala As Teigha.Geometry.Point3d

        ' Default step value passed to the recalculation routines when the pointer's xdata has no
        ' third item.
        Dim skalarno_racunanje As Double = 0.1
        Dim doc_ku_kn As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db_ku_kn As Teigha.DatabaseServices.Database = doc_ku_kn.Database

        ' Both picks accept block references only. AddAllowedClass with True asks for the exact
        ' class, and the reject message is shown for anything else.
        Dim op_u As New Bricscad.EditorInput.PromptEntityOptions(vbLf & "Oznacite KI/KU:")

        Dim op_e As Bricscad.EditorInput.Editor = doc_ku_kn.Editor

        op_u.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf & "")

        Dim type_As_Type1 = GetType(Teigha.DatabaseServices.BlockReference)
        op_u.AddAllowedClass(type_As_Type1, True)
        ' The result is kept as Object, so status and ObjectID below are resolved late-bound at
        ' run time.
        Dim res As Object = op_e.GetEntity(op_u)
        Dim resPS As Object = res.status

        ' Cancel, Error and any other status end the routine at once; no transaction has been
        ' started yet at this point.
        Select Case resPS
            Case Bricscad.EditorInput.PromptStatus.OK
                Using Tl As Teigha.DatabaseServices.Transaction = db_ku_kn.TransactionManager.StartTransaction()
                    ' The picked entity is opened for write. The class filter above already limits
                    ' the pick to block references, so the TypeOf test is a second guard.
                    Dim ent As Teigha.DatabaseServices.Entity = DirectCast(res.ObjectID.GetObject(Teigha.DatabaseServices.OpenMode.ForWrite), Teigha.DatabaseServices.Entity)
                    If TypeOf (ent) Is Teigha.DatabaseServices.BlockReference Then
                        Dim br As Teigha.DatabaseServices.BlockReference = DirectCast(ent, Teigha.DatabaseServices.BlockReference)
                        Dim regTable_ As Teigha.DatabaseServices.RegAppTable = DirectCast(Tl.GetObject(db_ku_kn.RegAppTableId, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.RegAppTable)

                        ' Registers "<layer>_P" as an application name when it is missing,
                        ' upgrading the table from read to write first. The record is added to the
                        ' transaction, so it persists only if Tl is committed.
                        If Not (regTable_.Has(br.Layer & "_P")) Then
                            regTable_.UpgradeOpen()

                            Dim RTR_ As New Teigha.DatabaseServices.RegAppTableRecord
                            RTR_.Name = br.Layer & "_P"
                            regTable_.Add(RTR_)
                            Tl.AddNewlyCreatedDBObject(RTR_, True)
                        End If
                        ' The "_P" xdata is read by position: item 0, the application name, is
                        ' skipped; item 1 is the label later looked up in the ";" list; item 2 is
                        ' the KN/KU marker; items 3 to 6 are further texts. Items past 6 are
                        ' ignored.
                        Dim broj_xdati_SQL_48 As Integer = 0
                        Dim rb_SQL_48 As Teigha.DatabaseServices.ResultBuffer = ent.GetXDataForApplication(br.Layer & "_P")

                        ' Without "_P" xdata on the first block, the table and transaction are
                        ' released without commit and Ponovo_micanje_kota is called in place of
                        ' the rest; the routine then ends.
                        If (rb_SQL_48 Is Nothing) Then
                            regTable_.Dispose()

                            Tl.Dispose()

                            Call Ponovo_micanje_kota()
                            Exit Sub
                        Else
                            ' The counter advances once per item, so a missing item leaves the
                            ' matching variable at its "0" default.
                            For Each rb_obj In rb_SQL_48

                                If (broj_xdati_SQL_48 = 1) Then
                                    slova_od_kote_nivo_P = rb_obj.Value.ToString
                                End If
                                If (broj_xdati_SQL_48 = 2) Then
                                    oznaka_slova_od_kote_nivo_P = rb_obj.Value.ToString
                                End If
                                If (broj_xdati_SQL_48 = 3) Then
                                    slova_nazad_kote_nivo_P = rb_obj.Value.ToString
                                End If
                                If (broj_xdati_SQL_48 = 4) Then
                                    oznaka_slova_nazad_kote_nivo_P = rb_obj.Value.ToString
                                End If
                                If (broj_xdati_SQL_48 = 5) Then
                                    slova_nazad_kote_uljeva_P = rb_obj.Value.ToString
                                End If
                                If (broj_xdati_SQL_48 = 6) Then
                                    oznaka_slova_nazad_kote_uljeva_P = rb_obj.Value.ToString
                                End If
                                broj_xdati_SQL_48 = broj_xdati_SQL_48 + 1
                            Next
                        End If

                        ' Formatting 0.6 under the current culture gives "0.6" or "0,6", so its
                        ' second character is the culture's decimal separator. The two tests below
                        ' rewrite the six texts to use that separator; for example "12,5" becomes
                        ' "12.5" where the separator is ".".
                        Dim decimalni_separator As Double = 0.6

                        If Mid(decimalni_separator.ToString, 2, 1) = "." Then
                            slova_od_kote_nivo_P = slova_od_kote_nivo_P.Replace(",", ".")
                            oznaka_slova_od_kote_nivo_P = oznaka_slova_od_kote_nivo_P.Replace(",", ".")
                            slova_nazad_kote_nivo_P = slova_nazad_kote_nivo_P.Replace(",", ".")
                            oznaka_slova_nazad_kote_nivo_P = oznaka_slova_nazad_kote_nivo_P.Replace(",", ".")
                            slova_nazad_kote_uljeva_P = slova_nazad_kote_uljeva_P.Replace(",", ".")
                            oznaka_slova_nazad_kote_uljeva_P = oznaka_slova_nazad_kote_uljeva_P.Replace(",", ".")
                        End If

                        ' At most one of the two tests applies, since the second character can
                        ' match only one of the separators.
                        If Mid(decimalni_separator.ToString, 2, 1) = "," Then
                            slova_od_kote_nivo_P = slova_od_kote_nivo_P.Replace(".", ",")
                            oznaka_slova_od_kote_nivo_P = oznaka_slova_od_kote_nivo_P.Replace(".", ",")
                            slova_nazad_kote_nivo_P = slova_nazad_kote_nivo_P.Replace(".", ",")
                            oznaka_slova_nazad_kote_nivo_P = oznaka_slova_nazad_kote_nivo_P.Replace(".", ",")
                            slova_nazad_kote_uljeva_P = slova_nazad_kote_uljeva_P.Replace(".", ",")
                            oznaka_slova_nazad_kote_uljeva_P = oznaka_slova_nazad_kote_uljeva_P.Replace(".", ",")
                        End If

                        ' Default prompt label. It is kept when the marker is neither KN nor KU,
                        ' but in that case no second pick is made.
                        Dim label_KU_KN As String = "KU (plava boja)"

                        ' The second pick is requested only when the first block is marked KN or
                        ' KU, and the partner must carry the other marker. A KN first block
                        ' expects KU, and a KU first block expects KN; any other marker falls
                        ' through to Commit with nothing further done.
                        If (oznaka_slova_od_kote_nivo_P = "KN") Or (oznaka_slova_od_kote_nivo_P = "KU") Then
                            If (oznaka_slova_od_kote_nivo_P = "KN") Then
                                drugi_podatak_lokalni = "KU"
                                label_KU_KN = "KU (plava boja)"
                            Else
                                drugi_podatak_lokalni = "KN"
                                label_KU_KN = "KI (crvena boja)"
                            End If

                            ' Same block-only pick as before, with the prompt naming the expected
                            ' partner.
                            Dim op_u1 As New Bricscad.EditorInput.PromptEntityOptions(vbLf & "Oznacite " & label_KU_KN & " :")

                            Dim op_e1 As Bricscad.EditorInput.Editor = doc_ku_kn.Editor

                            op_u1.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf & "")

                            Dim type_As_Type11 = GetType(Teigha.DatabaseServices.BlockReference)
                            op_u1.AddAllowedClass(type_As_Type11, True)
                            Dim res1 As Object = op_e1.GetEntity(op_u1)
                            Dim resPS1 As Object = res1.status
                            ' Any status other than OK ends the routine inside the Using block,
                            ' which disposes Tl without commit.
                            Select Case resPS1
                                Case Bricscad.EditorInput.PromptStatus.OK
                                    Dim ent_dva As Teigha.DatabaseServices.Entity = DirectCast(res1.ObjectID.GetObject(Teigha.DatabaseServices.OpenMode.ForWrite), Teigha.DatabaseServices.Entity)
                                    If TypeOf (ent_dva) Is Teigha.DatabaseServices.BlockReference Then
                                        Dim br_dva As Teigha.DatabaseServices.BlockReference = DirectCast(ent_dva, Teigha.DatabaseServices.BlockReference)
                                        ' lejer_v20 is set from the first block before the
                                        ' partner's xdata is checked, so it changes even when the
                                        ' pair is later rejected.
                                        lejer_v20 = br.Layer
                                        Dim broj_xdati_SQL_48_dva As Integer = 0
                                        ' The partner's xdata is read under the first block's
                                        ' layer name. The test below also requires both blocks to
                                        ' share that layer.
                                        Dim rb_SQL_48_dva As Teigha.DatabaseServices.ResultBuffer = ent_dva.GetXDataForApplication(br.Layer & "_P")
                                        ' When the partner lacks the xdata or sits on another
                                        ' layer, its N values keep their "0" defaults. The marker
                                        ' test further down then fails, and no calculation is
                                        ' done.
                                        If (rb_SQL_48_dva Is Nothing) Or Not (br.Layer = br_dva.Layer) Then
                                        Else
                                            For Each rb_obj In rb_SQL_48_dva
                                                If (broj_xdati_SQL_48_dva = 1) Then
                                                    slova_od_kote_nivo_N = rb_obj.Value.ToString
                                                End If
                                                If (broj_xdati_SQL_48_dva = 2) Then
                                                    oznaka_slova_od_kote_nivo_N = rb_obj.Value.ToString
                                                End If
                                                If (broj_xdati_SQL_48_dva = 3) Then
                                                    slova_nazad_kote_nivo_N = rb_obj.Value.ToString
                                                End If
                                                If (broj_xdati_SQL_48_dva = 4) Then
                                                    oznaka_slova_nazad_kote_nivo_N = rb_obj.Value.ToString
                                                End If
                                                If (broj_xdati_SQL_48_dva = 5) Then
                                                    slova_nazad_kote_uljeva_N = rb_obj.Value.ToString
                                                End If
                                                If (broj_xdati_SQL_48_dva = 6) Then
                                                    oznaka_slova_nazad_kote_uljeva_N = rb_obj.Value.ToString
                                                End If
                                                broj_xdati_SQL_48_dva = broj_xdati_SQL_48_dva + 1
                                            Next
                                        End If

                                        ' Same separator normalization as for the first block,
                                        ' applied to the partner's six texts.
                                        Dim decimalni_separator_prije_dva As Double = 0.6

                                        If Mid(decimalni_separator_prije_dva.ToString, 2, 1) = "." Then
                                            slova_od_kote_nivo_N = slova_od_kote_nivo_N.Replace(",", ".")
                                            oznaka_slova_od_kote_nivo_N = oznaka_slova_od_kote_nivo_N.Replace(",", ".")
                                            slova_nazad_kote_nivo_N = slova_nazad_kote_nivo_N.Replace(",", ".")
                                            oznaka_slova_nazad_kote_nivo_N = oznaka_slova_nazad_kote_nivo_N.Replace(",", ".")
                                            slova_nazad_kote_uljeva_N = slova_nazad_kote_uljeva_N.Replace(",", ".")
                                            oznaka_slova_nazad_kote_uljeva_N = oznaka_slova_nazad_kote_uljeva_N.Replace(",", ".")
                                        End If

                                        If Mid(decimalni_separator_prije_dva.ToString, 2, 1) = "," Then
                                            slova_od_kote_nivo_N = slova_od_kote_nivo_N.Replace(".", ",")
                                            oznaka_slova_od_kote_nivo_N = oznaka_slova_od_kote_nivo_N.Replace(".", ",")
                                            slova_nazad_kote_nivo_N = slova_nazad_kote_nivo_N.Replace(".", ",")
                                            oznaka_slova_nazad_kote_nivo_N = oznaka_slova_nazad_kote_nivo_N.Replace(".", ",")
                                            slova_nazad_kote_uljeva_N = slova_nazad_kote_uljeva_N.Replace(".", ",")
                                            oznaka_slova_nazad_kote_uljeva_N = oznaka_slova_nazad_kote_uljeva_N.Replace(".", ",")
                                        End If

                                        ' A partner whose item 3 is "FIXEDFIRST" has to be picked
                                        ' first. In that case the routine shows a message and ends
                                        ' without commit.
                                        If (slova_nazad_kote_nivo_N = "FIXEDFIRST") Then
                                            MsgBox("Kota uljeva račve je fiksna, potrebno je označiti prvo nju a zatim neku drugu kotu izljeva!", MsgBoxStyle.OkOnly, "ElneVo")
                                            Tl.Dispose()
                                            Exit Sub
                                        End If
                                        '_____________________________________________________________________________________

                                        If (oznaka_slova_od_kote_nivo_N = drugi_podatak_lokalni) And (Not slova_od_kote_nivo_P = slova_od_kote_nivo_N) Then

                                            ' These module-level values (the partner marker, both
                                            ' block positions and the partner's layer) are set
                                            ' before the jig starts further down.
                                            ' identifikator_racunanje_kota is cleared again here,
                                            ' right before that.
                                            drugi_podatak_rac_kota = drugi_podatak_lokalni
                                            identifikator_racunanje_kota = 0
                                            pozicija_racunanje_kota = br_dva.Position
                                            pozicija_prvog = br.Position
                                            brojkanal_poziv_funkcije = br_dva.Layer
                                            Dim pronadjeni_blokovi_radnovanje_kota As New Teigha.DatabaseServices.ObjectIdCollection
                                            ' Filter for ESSO_POINTER block references on the
                                            ' partner's layer that also carry "<layer>_N" xdata;
                                            ' all three conditions must hold.
                                            Dim SelTvRadnovanje_kota(2) As Teigha.DatabaseServices.TypedValue
                                            SelTvRadnovanje_kota.SetValue(New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.BlockName, "ESSO_POINTER"), 0)
                                            SelTvRadnovanje_kota.SetValue(New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.ExtendedDataRegAppName, br_dva.Layer & "_N"), 1)
                                            SelTvRadnovanje_kota.SetValue(New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.LayerName, br_dva.Layer), 2)
                                            Dim SelRadnovanje_kota_Filter As New Bricscad.EditorInput.SelectionFilter(SelTvRadnovanje_kota)
                                            Dim edX_Radnovanje_kota As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                            Dim selRes_Radnovanje_kota As Bricscad.EditorInput.PromptSelectionResult = edX_Radnovanje_kota.SelectAll(SelRadnovanje_kota_Filter)

                                            If selRes_Radnovanje_kota.Status = Bricscad.EditorInput.PromptStatus.OK Then

                                                Dim sSet_Radnovanje_kota As Bricscad.EditorInput.SelectionSet = selRes_Radnovanje_kota.Value
                                                pronadjeni_blokovi_radnovanje_kota = New Teigha.DatabaseServices.ObjectIdCollection(sSet_Radnovanje_kota.GetObjectIds())

                                                ' If several pointers match, each is read in turn,
                                                ' and the last one's position and values are the
                                                ' ones left in the variables. The position is copied
                                                ' to three module-level variables.
                                                For Each objID_Radnovanje_kota In pronadjeni_blokovi_radnovanje_kota
                                                    Dim entX_Radnovanje_kota As Teigha.DatabaseServices.Entity = Tl.GetObject(objID_Radnovanje_kota, Teigha.DatabaseServices.OpenMode.ForRead)
                                                    Dim br_2_1_kanal As Teigha.DatabaseServices.BlockReference = entX_Radnovanje_kota
                                                    tocka_kanala = br_2_1_kanal.Position
                                                    tocka_pointera_GLOBAL = tocka_kanala
                                                    vrati_tocku_uzduzni = tocka_kanala
                                                    ' The "_N" xdata is read by position: 1 is the
                                                    ' height, 2 the scale, 3 the step value, 5 an extra
                                                    ' text and 6 the color. Items 0 and 4 are not read.
                                                    Dim brojac_racunanje_tekst As Integer = 0
                                                    Dim rb_SQL_racunanje As Teigha.DatabaseServices.ResultBuffer = entX_Radnovanje_kota.GetXDataForApplication(br.Layer & "_N")

                                                    ' A matching pointer without this xdata ends the
                                                    ' routine without commit.
                                                    If (rb_SQL_racunanje Is Nothing) Then
                                                        Tl.Dispose()
                                                        Exit Sub
                                                    Else
                                                        ' The flag is set by any item that is not numeric,
                                                        ' so bad data is reported once, after all items are
                                                        ' read.
                                                        Dim neispravan_broj As Boolean = False
                                                        For Each rb_obj In rb_SQL_racunanje

                                                            ' Items 1 and 2 are converted with the current
                                                            ' culture as they stand; only item 3 gets the
                                                            ' separator swap.
                                                            If (brojac_racunanje_tekst = 1) Then
                                                                If Not IsNumeric(rb_obj.Value.ToString) Then neispravan_broj = True
                                                                VISINA_KOTE_P_racunanje = rb_obj.Value.ToString
                                                                VISINA_KOTE_P_GLOBAL = VISINA_KOTE_P_racunanje
                                                            End If
                                                            If (brojac_racunanje_tekst = 2) Then
                                                                If Not IsNumeric(rb_obj.Value.ToString) Then neispravan_broj = True
                                                                promenljivi_tekst_nanosa = rb_obj.Value.ToString
                                                                skala_racunanje = promenljivi_tekst_nanosa
                                                            End If
                                                            ' The step value is rewritten to the current
                                                            ' culture's separator before the numeric check, so
                                                            ' both spellings pass. For example, on a "." culture
                                                            ' "0,25" becomes "0.25". Both tests read the same
                                                            ' culture separator.
                                                            If (brojac_racunanje_tekst = 3) Then
                                                                Dim broj_kanala_rac_kota_ru As String = rb_obj.Value.ToString
                                                                Dim decimalni_separator_tri As Double = 0.6

                                                                If Mid(decimalni_separator_tri.ToString, 2, 1) = "," Then
                                                                    broj_kanala_rac_kota_ru = broj_kanala_rac_kota_ru.Replace(".", ",")
                                                                End If

                                                                If Mid(decimalni_separator_prije_dva.ToString, 2, 1) = "." Then
                                                                    broj_kanala_rac_kota_ru = broj_kanala_rac_kota_ru.Replace(",", ".")
                                                                End If

                                                                ' Implicit String-to-Double conversion under the
                                                                ' current culture, of a checked number.
                                                                If Not IsNumeric(broj_kanala_rac_kota_ru) Then neispravan_broj = True
                                                                skalarno_racunanje = broj_kanala_rac_kota_ru
                                                            End If
                                                            If (brojac_racunanje_tekst = 5) Then
                                                                uzduzni_i_ru_uvecaj_rotiraj = rb_obj.Value.ToString
                                                            End If
                                                            If (brojac_racunanje_tekst = 6) Then
                                                                uzduzni_i_ru_uvecaj_rotiraj_boja = rb_obj.Value.ToString
                                                            End If
                                                            brojac_racunanje_tekst = brojac_racunanje_tekst + 1
                                                        Next
                                                        ' An empty or "0" color falls back to 8. Any other
                                                        ' text must be a number and is converted to Integer.
                                                        If uzduzni_i_ru_uvecaj_rotiraj_boja = "" Or uzduzni_i_ru_uvecaj_rotiraj_boja = "0" Then
                                                            uzduzni_i_ru_uvecaj_rotiraj_boja_integer = 8
                                                        Else
                                                            If Not IsNumeric(uzduzni_i_ru_uvecaj_rotiraj_boja) Then neispravan_broj = True
                                                            uzduzni_i_ru_uvecaj_rotiraj_boja_integer = uzduzni_i_ru_uvecaj_rotiraj_boja
                                                        End If

                                                        ' On any bad number the routine shows a message and
                                                        ' ends without commit, before the jig is started.
                                                        If neispravan_broj Then
                                                            MsgBox("Podaci pointera kote nisu ispravni brojevi!", MsgBoxStyle.OkOnly, "ESScad")
                                                            Tl.Dispose()
                                                            Exit Sub
                                                        End If
                                                    End If
                                                Next
                                            End If
                                            ' Drops the first 10 characters of the partner's layer
                                            ' name; for example, "ESS_KANAL_12" gives "12". That
                                            ' number selects the flip setting stored in
                                            ' FLIP_UZDUZNI_PUBLIC.
                                            Dim broj_kanala_iz_umjesto_ESS_KANAL_10000 As String = Right(br_dva.Layer, br_dva.Layer.Length - 10)
                                            FLIP_UZDUZNI_PUBLIC = UTVRDIVANJE_FLIP_KANALA(broj_kanala_iz_umjesto_ESS_KANAL_10000)
                                            ' GASI_ROLLOVER before the jig and UKLJUCI_ROLLOVER
                                            ' after it form a pair, so keep both around StartJig.
                                            Call GASI_ROLLOVER()

                                            ' The point monitor handler is attached only for the
                                            ' duration of StartJig and detached right after. Left
                                            ' attached, it would keep firing on later cursor moves
                                            ' in this document.
                                            AddHandler Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.PointMonitor, AddressOf micanje_kota_monitor.OnPointMonitor
                                            Dim mierenje1 As New racunanje_kota_draw_jig()

                                            ' StartJig returns before any of the following runs,
                                            ' so everything after depends on what the jig and
                                            ' monitor left in the module variables.
                                            mierenje1.StartJig()
                                            RemoveHandler Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.PointMonitor, AddressOf micanje_kota_monitor.OnPointMonitor

                                            Call UKLJUCI_ROLLOVER()

                                            ' The recalculation runs only if
                                            ' identifikator_racunanje_kota is 1 here. This routine
                                            ' set it to 0 before the jig and never sets it to 1
                                            ' itself.
                                            If identifikator_racunanje_kota = 1 Then

                                                ' Same 10-character strip as above; for example,
                                                ' "ESS_KANAL_12" gives "12". The number names the
                                                ' "ESScad_KANAL<n>" application on the circle
                                                ' searched next.
                                                Dim broj_kanala_iz_umjesto_ESS_KANAL_100000 As String = Right(br_dva.Layer, br_dva.Layer.Length - 10)
                                                brojkanala_ku = broj_kanala_iz_umjesto_ESS_KANAL_100000
                                                c_uzduznog_br_kanala = broj_kanala_iz_umjesto_ESS_KANAL_100000
                                                promenljivi_tekst = br_dva.Layer

                                                Dim pronadjeni_blokovi_napon_GeoTok As New Teigha.DatabaseServices.ObjectIdCollection
                                                ' Filter for circles on layer ESS_RO that carry that
                                                ' application's xdata.
                                                Dim SelTv_ID(2) As Teigha.DatabaseServices.TypedValue
                                                SelTv_ID.SetValue(New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.Start, "Circle,"), 0)
                                                SelTv_ID.SetValue(New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & broj_kanala_iz_umjesto_ESS_KANAL_100000), 1)
                                                SelTv_ID.SetValue(New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.LayerName, "ESS_RO"), 2)
                                                Dim SelFt_ID As New Bricscad.EditorInput.SelectionFilter(SelTv_ID)
                                                Dim edId_ID As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                                Dim selRes_ID As Bricscad.EditorInput.PromptSelectionResult = edId_ID.SelectAll(SelFt_ID)

                                                If selRes_ID.Status = Bricscad.EditorInput.PromptStatus.OK Then

                                                    Dim sSet_ID As Bricscad.EditorInput.SelectionSet = selRes_ID.Value
                                                    pronadjeni_blokovi_napon_GeoTok = New Teigha.DatabaseServices.ObjectIdCollection(sSet_ID.GetObjectIds())

                                                    ' Item 1 of each circle's xdata is a ";"-separated
                                                    ' list of labels. The string is declared outside the
                                                    ' loop, so a circle whose xdata has no item 1 reuses
                                                    ' the previous circle's list.
                                                    Dim xdaeni_podaci_za_oblast_ As String = ""

                                                    For Each objID_ID In pronadjeni_blokovi_napon_GeoTok
                                                        Dim entX_ID As Teigha.DatabaseServices.Entity = Tl.GetObject(objID_ID, Teigha.DatabaseServices.OpenMode.ForRead)
                                                        Dim broj_xdati_ As Integer = 0
                                                        Dim rb_45 As Teigha.DatabaseServices.ResultBuffer = entX_ID.GetXDataForApplication("ESScad_KANAL" & broj_kanala_iz_umjesto_ESS_KANAL_100000)

                                                        ' A circle without that xdata ends the routine
                                                        ' without commit.
                                                        If (rb_45 Is Nothing) Then
                                                            Tl.Dispose()
                                                            Exit Sub
                                                        Else
                                                            For Each rb_obj In rb_45

                                                                If (broj_xdati_ = 1) Then
                                                                    xdaeni_podaci_za_oblast_ = rb_obj.Value.ToString
                                                                End If
                                                                broj_xdati_ += 1
                                                            Next
                                                        End If

                                                        Dim indeks_prvog_pojavljivanja_ID_ As Integer = 0
                                                        Dim indeks_zadnjeg_pojavljivanja_ID_ As Integer = 0
                                                        Dim brojac_for_ID_ As Integer = 0
                                                        Dim brojac_prvo_drugo_ID_ As Integer = 0
                                                        Dim prvi_indeks_ID_ As Integer = 0
                                                        ' Finds the positions of the first and second
                                                        ' block's labels in the list. When a label occurs
                                                        ' more than once the last occurrence wins, and a
                                                        ' missing label leaves its index at 0.
                                                        Dim nizPodaci_ID_() As String = xdaeni_podaci_za_oblast_.Split(";")

                                                        For XA = 0 To UBound(nizPodaci_ID_)

                                                            If nizPodaci_ID_(XA) = slova_od_kote_nivo_P Then
                                                                indeks_prvog_pojavljivanja_ID_ = XA
                                                            End If
                                                            If nizPodaci_ID_(XA) = slova_od_kote_nivo_N Then
                                                                indeks_zadnjeg_pojavljivanja_ID_ = XA
                                                            End If
                                                        Next
                                                        ' The entries between the two labels are processed,
                                                        ' excluding the first block's label and including
                                                        ' the partner's. For example, with "R1;R2;R3;R4",
                                                        ' first "R1" (index 0) and partner "R3" (index 2)
                                                        ' give XA = 1 to 2, handling R2 and R3 with "PRVI"
                                                        ' and the first block's layer.
                                                        If indeks_prvog_pojavljivanja_ID_ < indeks_zadnjeg_pojavljivanja_ID_ Then

                                                            prvi_indeks_ID_ = indeks_prvog_pojavljivanja_ID_
                                                            brojac_prvo_drugo_ID_ = indeks_zadnjeg_pojavljivanja_ID_
                                                            ' The three list builders receive the whole list and
                                                            ' the first block's layer before any entry is
                                                            ' recalculated.
                                                            napuni_listu_sa_kotama_object_id(xdaeni_podaci_za_oblast_, br.Layer)
                                                            stavi_u_listu_okna(xdaeni_podaci_za_oblast_, br.Layer)
                                                            stavi_u_listu_TEKST_RO1(xdaeni_podaci_za_oblast_, br.Layer)

                                                            For XA = prvi_indeks_ID_ + 1 To brojac_prvo_drugo_ID_

                                                                rac_kota = 1

                                                                ' Only entries starting with "R" are recalculated,
                                                                ' each by the three routines in the same order.
                                                                ' rac_kota is set to 1 on every step of the loop,
                                                                ' including skipped entries.
                                                                If Left(nizPodaci_ID_(XA), 1) = "R" Then
                                                                    Dim uvecaj_slova_kraj_ As String = "NE"
                                                                    ' The last entry of the range, which is the
                                                                    ' partner's own label, is flagged "DA"; all others
                                                                    ' get "NE".
                                                                    If XA = brojac_prvo_drugo_ID_ Then
                                                                        uvecaj_slova_kraj_ = "DA"
                                                                    End If
                                                                    racunanje_kote_nivilete_object_id(nizPodaci_ID_(XA), br.Layer, vrati_pad_micanje_kota, br.Position, skalarno_racunanje, tocka_kanala, VISINA_KOTE_P_racunanje, "PRVI", uvecaj_slova_kraj_, XA)
                                                                    racunanje_kote_uljeva_object_id(nizPodaci_ID_(XA), br.Layer, vrati_pad_micanje_kota, br.Position, skalarno_racunanje, tocka_kanala, VISINA_KOTE_P_racunanje, "PRVI", uvecaj_slova_kraj_, XA)
                                                                    racunanje_kote_dna_object_id(nizPodaci_ID_(XA), br.Layer, vrati_pad_micanje_kota, br.Position, skalarno_racunanje, tocka_kanala, VISINA_KOTE_P_racunanje, "PRVI", uvecaj_slova_kraj_, XA)
                                                                End If
                                                            Next
                                                        Else
                                                            ' Here the partner's label comes first in the list,
                                                            ' so the range runs from it up to just before the
                                                            ' first block's label. For example, with
                                                            ' "R1;R2;R3;R4", first "R3" (index 2) and partner
                                                            ' "R1" (index 0) give XA = 0 to 1, handling R1 and
                                                            ' R2 with "DRUGI" and the partner's layer. Equal
                                                            ' indices, as when neither label is found, give an
                                                            ' empty range.
                                                            prvi_indeks_ID_ = indeks_zadnjeg_pojavljivanja_ID_
                                                            brojac_prvo_drugo_ID_ = indeks_prvog_pojavljivanja_ID_

                                                            napuni_listu_sa_kotama_object_id(xdaeni_podaci_za_oblast_, br.Layer)
                                                            stavi_u_listu_okna(xdaeni_podaci_za_oblast_, br.Layer)
                                                            stavi_u_listu_TEKST_RO1(xdaeni_podaci_za_oblast_, br.Layer)

                                                            For XA = prvi_indeks_ID_ To brojac_prvo_drugo_ID_ - 1

                                                                rac_kota = 1

                                                                If Left(nizPodaci_ID_(XA), 1) = "R" Then
                                                                    Dim uvecaj_slova_kraj_ As String = "NE"
                                                                    ' In this direction the partner's entry is the first
                                                                    ' of the range, so that entry gets "DA".
                                                                    If XA = prvi_indeks_ID_ Then
                                                                        uvecaj_slova_kraj_ = "DA"
                                                                    End If
                                                                    ' This branch passes the partner's layer where the
                                                                    ' other branch passes the first block's layer; the
                                                                    ' position, step value, pointer point and height are
                                                                    ' the same.
                                                                    racunanje_kote_nivilete_object_id(nizPodaci_ID_(XA), br_dva.Layer, vrati_pad_micanje_kota, br.Position, skalarno_racunanje, tocka_kanala, VISINA_KOTE_P_racunanje, "DRUGI", uvecaj_slova_kraj_, XA)
                                                                    racunanje_kote_uljeva_object_id(nizPodaci_ID_(XA), br_dva.Layer, vrati_pad_micanje_kota, br.Position, skalarno_racunanje, tocka_kanala, VISINA_KOTE_P_racunanje, "DRUGI", uvecaj_slova_kraj_, XA)
                                                                    racunanje_kote_dna_object_id(nizPodaci_ID_(XA), br_dva.Layer, vrati_pad_micanje_kota, br.Position, skalarno_racunanje, tocka_kanala, VISINA_KOTE_P_racunanje, "DRUGI", uvecaj_slova_kraj_, XA)
                                                                End If
                                                            Next
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If
                                    End If
                                ' Cancel, Error or any other status on the second pick ends the
                                ' routine. Leaving the Using block disposes Tl without commit.
                                Case Bricscad.EditorInput.PromptStatus.Cancel
                                    Exit Sub
                                Case Bricscad.EditorInput.PromptStatus.Error
                                    Exit Sub
                                Case Else
                                    Exit Sub
                            End Select
                        End If
                    End If
                    ' Reached when no step above has left the routine. Commit keeps the registered
                    ' application name and anything else done through Tl.
                    Tl.Commit()
                    Tl.Dispose()
                End Using
            Case Bricscad.EditorInput.PromptStatus.Cancel
                Exit Sub
            Case Bricscad.EditorInput.PromptStatus.Error
                Exit Sub
            Case Else
                Exit Sub
        End Select

        ' The repaint runs in its own transaction after the first one is closed. It needs both
        ' v19_farbaj_uzduzni at 0 and the flag from the jig at 1.
        If v19_farbaj_uzduzni = 0 Then

            If identifikator_racunanje_kota = 1 Then

                Dim doc_ku_kn_farbam As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                Dim db_ku_kn_farbam As Teigha.DatabaseServices.Database = doc_ku_kn_farbam.Database
                Using acTrans As Teigha.DatabaseServices.Transaction = db_ku_kn_farbam.TransactionManager.StartTransaction()

                    Dim pronadjeni_blokovi_napon_GeoTok As New Teigha.DatabaseServices.ObjectIdCollection

                    Dim SelTv_CircleID(2) As Teigha.DatabaseServices.TypedValue
                    ' Same pointer search as before, now using the layer saved from the partner.
                    SelTv_CircleID.SetValue(New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.BlockName, "ESSO_POINTER"), 0)
                    SelTv_CircleID.SetValue(New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.ExtendedDataRegAppName, brojkanal_poziv_funkcije & "_" & "N"), 1)
                    SelTv_CircleID.SetValue(New Teigha.DatabaseServices.TypedValue(Teigha.DatabaseServices.DxfCode.LayerName, brojkanal_poziv_funkcije), 2)
                    Dim SelFt_CircleID As New Bricscad.EditorInput.SelectionFilter(SelTv_CircleID)
                    Dim edId_CircleID As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                    Dim selRes_CircleID As Bricscad.EditorInput.PromptSelectionResult = edId_CircleID.SelectAll(SelFt_CircleID)

                    If selRes_CircleID.Status = Bricscad.EditorInput.PromptStatus.OK Then

                        Dim sSet_CircleID As Bricscad.EditorInput.SelectionSet = selRes_CircleID.Value
                        pronadjeni_blokovi_napon_GeoTok = New Teigha.DatabaseServices.ObjectIdCollection(sSet_CircleID.GetObjectIds())

                        ' Each matching pointer is handled separately, so the two calls at the end
                        ' of the loop run once per pointer.
                        For Each objID_CircleID In pronadjeni_blokovi_napon_GeoTok
                            Dim ent_C As Teigha.DatabaseServices.Entity = acTrans.GetObject(objID_CircleID, Teigha.DatabaseServices.OpenMode.ForRead)
                            ' The direct cast relies on the block-name filter above.
                            Dim br_RC As Teigha.DatabaseServices.BlockReference = DirectCast(ent_C, Teigha.DatabaseServices.BlockReference)
                            ' Per-pointer defaults used when an xdata item is absent: 3, 0, "0.1",
                            ' 1 and color 8.
                            Dim grafika_c As String = 3
                            Dim HOROZONTALA_c As String = 0

                            Dim promenljivi_tekst_c As String = "0.1"
                            Dim promenljivi_tekst_nanosa_c As String = 1
                            Dim promenljivi_tekst_nanosa_rotiranje_c As String = "0"
                            Dim promenljivi_tekst_nanosa_uvecaj_rotiraj_boja_integer_c As Integer = 8

                            Dim broj_xdati_SQL_c As Integer = 0
                            Dim rb_SQL_c As Teigha.DatabaseServices.ResultBuffer = ent_C.GetXDataForApplication(brojkanal_poziv_funkcije & "_" & "N")

                            ' A pointer without the xdata ends the routine, and the transaction is
                            ' disposed without commit.
                            If (rb_SQL_c Is Nothing) Then
                                acTrans.Dispose()

                                Exit Sub
                            Else
                                For Each rb_obj In rb_SQL_c

                                    If (broj_xdati_SQL_c = 1) Then
                                        promenljivi_tekst_nanosa_rotiranje_c = rb_obj.Value.ToString
                                    End If
                                    ' CDbl converts under the current culture. With On Error
                                    ' Resume Next, a failed conversion leaves the default of 1.
                                    If (broj_xdati_SQL_c = 2) Then
                                        promenljivi_tekst_nanosa_c = CDbl(rb_obj.Value.ToString)

                                    End If
                                    ' Item 3 gets the same separator swap as for the first
                                    ' pointer, so "0,1" and "0.1" end up in the current culture's
                                    ' form.
                                    If (broj_xdati_SQL_c = 3) Then
                                        promenljivi_tekst_c = rb_obj.Value.ToString
                                        Dim decimalni_separator As Double = 0.6

                                        If Mid(decimalni_separator.ToString, 2, 1) = "," Then
                                            promenljivi_tekst_c = promenljivi_tekst_c.Replace(".", ",")
                                        End If

                                        If Mid(decimalni_separator.ToString, 2, 1) = "." Then
                                            promenljivi_tekst_c = promenljivi_tekst_c.Replace(",", ".")
                                        End If
                                    End If
                                    If (broj_xdati_SQL_c = 5) Then
                                        grafika_c = CDbl(rb_obj.Value.ToString)
                                    End If
                                    If (broj_xdati_SQL_c = 6) Then
                                        HOROZONTALA_c = rb_obj.Value.ToString
                                    End If

                                    broj_xdati_SQL_c = broj_xdati_SQL_c + 1

                                Next
                                ' Same color rule as for the first pointer: empty or "0" gives 8,
                                ' and any other text is converted to Integer.
                                If HOROZONTALA_c = "" Or HOROZONTALA_c = "0" Then
                                    promenljivi_tekst_nanosa_uvecaj_rotiraj_boja_integer_c = 8
                                Else
                                    promenljivi_tekst_nanosa_uvecaj_rotiraj_boja_integer_c = HOROZONTALA_c
                                End If
                            End If
                            ' Sets the module-level point to this pointer's position before the
                            ' two calls, which both use the layer saved from the partner.
                            vrati_tocku_uzduzni = br_RC.Position
                            Call brisi_desni_dio_uzduznog(brojkanal_poziv_funkcije)
                            ' brisi_desni_dio_uzduznog runs before farbaj_uzduzni_racunanje_kota
                            ' on each pass, with the scale, step value, item 5 value and color
                            ' read above.
                            Call farbaj_uzduzni_racunanje_kota(brojkanal_poziv_funkcije, promenljivi_tekst_nanosa_c, promenljivi_tekst_c, grafika_c, promenljivi_tekst_nanosa_uvecaj_rotiraj_boja_integer_c)
                        Next
                    End If
                    ' Commits once, after all matching pointers have been handled.
                    acTrans.Commit()
                    acTrans.Dispose()
                End Using
            End If
        End If
    End Sub
End Module
