Imports System.Runtime.InteropServices
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry


Partial Module crtanje_uzduznog_module
    ''' <summary>
    ''' Moves one elevation marker of a longitudinal profile to a new height picked by dragging,
    ''' then rewrites the lines, labels and point records tied to it. All reads and writes share one
    ''' transaction, and it is committed only at the very end. Every early Exit Sub inside the Using
    ''' block leaves that transaction uncommitted, so nothing changed up to that point is kept. This
    ''' includes an application name registered a moment earlier.
    ''' </summary>
    Public Sub micanje_kota()

        ' DWG and DOC come from whichever document is active when the command starts. The searches
        ' further down fetch the editor again through MdiActiveDocument instead of reusing
        ' DOC.Editor. The database, the transaction and those selections therefore refer to the
        ' same drawing only while that document stays active for the whole command, the drag
        ' included.
        Dim DWG As Teigha.DatabaseServices.Database
        Dim DOC As Bricscad.ApplicationServices.Document
        Dim udubljenje_cijevi As Double

        ' Stays 0 unless a DLC line is matched before the drag. In that case it holds the diameter
        ' difference times 0.001, and it is added to or subtracted from the TDIL, KTDIL, TDID and
        ' KTDID labels.
        udubljenje_cijevi = 0.00
        ' Used as the height difference when the pointer holds no value at index 3.
        Dim visinska_razlika_obrnuto As Double = 0.1
        ' Starts at 1 and is overwritten from the reference pointer's XData when a pointer is
        ' found. Its only use in this method is to be handed on to the module-level SKALA_MICANJE,
        ' so changing it here affects nothing computed below.
        Dim Skala_za_micanje As Double = 1
        DOC = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        DWG = DOC.Database

        ' The prompt text begins with vbLf so that it appears on a fresh command line. The options
        ' object is completed by the next calls before GetEntity uses it, so any further
        ' restriction on what may be picked has to be added before that call.
        Dim peo As New Bricscad.EditorInput.PromptEntityOptions(vbLf & "Oznacite KU/KI/KD :")
        Dim edt As Bricscad.EditorInput.Editor = _
         DOC.Editor


        ' The reject message is set before the class restriction is added. With the restriction in
        ' place, a pick of any other entity type is refused with this text and the prompt is shown
        ' again, instead of control returning to the code with a wrong object.
        peo.SetRejectMessage("Niste oznacili dobar objekat:" + vbCrLf)
        ' The second argument requests an exact class match, so only BlockReference itself is
        ' accepted and subclasses are rejected.
        peo.AddAllowedClass(GetType(Teigha.DatabaseServices.BlockReference),
                            True)
        ' Held as Object, so Status and ObjectId below are resolved by late binding at run time.
        ' This needs Option Strict Off.
        Dim rezultat_odabira As Object = edt.GetEntity(peo)


        ' Because both the result and its status are held as Object, the comparisons with
        ' PromptStatus.OK, Cancel and Error are evaluated by late binding on the boxed enum value.
        ' Any status other than OK skips the whole edit, so no transaction is started for a
        ' cancelled or failed pick.
        Dim st_koje As Object = rezultat_odabira.status


        ' Only a successful pick reaches the transaction. From here on the picked object is
        ' reached through rezultat_odabira, which still holds the ObjectId returned by GetEntity.
        If st_koje = Bricscad.EditorInput.PromptStatus.OK Then

            ' Start a transaction
            '----------------------UCITAVANJE PODATAK S ODABRANE KOTE---------------------------
            Dim test_slog As String = "0"
            ' A position that is never found keeps the Point3d default (0,0,0). Its Y then enters
            ' the label arithmetic below as 0.
            Dim tocka_okretista_kote As Teigha.Geometry.Point3d
            Dim tocka_ure As Teigha.Geometry.Point3d
            Dim tocka_odtoka As Teigha.Geometry.Point3d
            Dim tocka_ulaza As Teigha.Geometry.Point3d
            Dim tocka_pointera_teksta As Teigha.Geometry.Point3d
            Dim visina_ka_hidro1 As Double

            ' The point fields start as the text "0" taken from test_slog. Each one is overwritten
            ' only if the marker's XData has a value at its index, so a buffer that stops after
            ' index 3 leaves the object type, size and diameter at "0". A missing point number
            ' leaves broj_tocke at "0", and that text is then used as the point number in every
            ' filter and comparison below.
            Dim broj_tocke As String = test_slog
            Dim kota_pada As String = "0"
            Dim tip_visinske_kote As String = test_slog
            Dim tip_objekta As String = test_slog
            Dim pozicija_kote As String = test_slog
            Dim velicina_pobocnice As String = test_slog
            Dim promjer_pobocnice As String = test_slog

            ' These six line fields are declared once, outside every loop. All the line and text
            ' scans below share them, both before and after the drag. Each scan overwrites them
            ' entity by entity, so between scans they hold whatever the last entity read
            ' contained, not the values of the line that matched.
            Dim br_slog As String = "0"
            Dim pozicija_kote_L As String = "0"
            Dim velicina_pobocnice_L As String = "0"
            Dim materijal_cijevi As String = "0"
            Dim promjer_pobocnice_L As String = "0"
            Dim tip_strane As String = "0"

            ' Every GetObject call below goes through this one transaction, including the objects
            ' opened ForWrite after the drag. An exception thrown anywhere inside the block leaves
            ' through End Using, which disposes the transaction without Commit, so every change
            ' made up to that moment is discarded.
            Using myTrans As Transaction = DWG.TransactionManager.StartTransaction()
                ' Opened ForWrite because the marker's Position is changed at the end of the
                ' command.
                Dim dobri_pointer As Entity = rezultat_odabira.objectid.getobject(OpenMode.ForWrite)
                ' The picker already limits the pick to exactly BlockReference, so this test
                ' passes for any entity that gets here. If it did not, control would skip to
                ' Commit with nothing changed, and ESSULT14 would still be called with broj_tocke
                ' at "0".
                If TypeOf dobri_pointer Is BlockReference Then
                    ' br and dobri_pointer are two typed views of the same object. br.Layer and
                    ' dobri_pointer.Layer are the same string, and the assignment to br.Position
                    ' at the end moves the very marker opened ForWrite above.
                    Dim br As BlockReference = dobri_pointer

                    ' The channel number is the layer name without its first ten characters; a
                    ' 14-character layer name yields its last four. A layer name shorter than ten
                    ' characters gives Right$ a negative length, and Right$ then throws an
                    ' ArgumentException.
                    brojkanala_ku = Right$(dobri_pointer.Layer, dobri_pointer.Layer.Length - 10)
                    ' The channel number is passed to UTVRDIVANJE_FLIP_KANALA and the result is
                    ' kept in the module-level FLIP_UZDUZNI_PUBLIC. Nothing in this method reads
                    ' that field again, while brojkanala_ku itself is later handed to ESSULT14
                    ' once the transaction has closed.
                    FLIP_UZDUZNI_PUBLIC = UTVRDIVANJE_FLIP_KANALA(brojkanala_ku)

                    '-------------------------------------------------------------------------------------
                    '-----------PROVJERA POSTOJANJA RJECNIKA------------

                    '---------Definicija pojma Ime aplikacije 


                    Dim regTable As RegAppTable = CType(myTrans.GetObject(DWG.RegAppTableId,
        OpenMode.ForRead),
        RegAppTable)
                    ' Registers "<layer>_P" when it is missing, so the XData reads and selection
                    ' filters below name a registered application. If the command later exits
                    ' without Commit, this registration is rolled back with everything else.
                    If Not regTable.Has(br.Layer + "_P") Then
                        ' The table was opened ForRead, so it has to be upgraded before a record
                        ' can be added. The upgrade happens only when the name is missing, so the
                        ' common case of an already registered name writes nothing to the table.
                        regTable.UpgradeOpen()
                        ' The new record gets the same name that was just tested.
                        ' AddNewlyCreatedDBObject ties it to myTrans, so the registration becomes
                        ' permanent only together with the command's other changes at Commit.
                        Dim pm As New RegAppTableRecord
                        pm.Name = br.Layer + "_P"
                        regTable.Add(pm)
                        myTrans.AddNewlyCreatedDBObject(pm, True)
                    End If


                    '---------------------------------------------------
                    '-----------UCITAVANJE PODATAK KOTE---------------------

                    Dim idx As Integer = 0
                    ' Reads the picked marker's XData under "<layer>_P". Index 0 of the buffer is
                    ' the application name itself, so the stored fields start at index 1. In order
                    ' they are the point number, level type, position, object type, size and
                    ' diameter.
                    Dim rb As ResultBuffer =
        dobri_pointer.GetXDataForApplication(br.Layer + "_P")
                    ' A marker without this XData is not part of the profile. The transaction is
                    ' dropped uncommitted and the command asks again through Ponovo_micanje_kota.
                    If rb Is Nothing Then
                        ' Both the table and the transaction are disposed before
                        ' Ponovo_micanje_kota is called, so that call does not run inside this
                        ' transaction. The Exit Sub that follows means none of the code below ever
                        ' sees the rejected marker.
                        regTable.Dispose()
                        myTrans.Dispose()
                        Ponovo_micanje_kota()
                        Exit Sub

                    Else
                        ' idx counts positions in the buffer. Index 0 has no branch and is
                        ' skipped, and values after index 6 are read but ignored. Each value is
                        ' turned into text with ToString, so a number stored as a real arrives in
                        ' the current culture's format. That is one reason the separator check
                        ' that follows is needed.
                        For Each tv As TypedValue In rb
                            If idx = 1 Then
                                broj_tocke = tv.Value.ToString()
                            End If
                            If idx = 2 Then
                                tip_visinske_kote = tv.Value.ToString()

                            End If

                            If idx = 3 Then
                                pozicija_kote = tv.Value.ToString()
                            End If

                            If idx = 4 Then
                                tip_objekta = tv.Value.ToString()
                            End If

                            If idx = 5 Then
                                velicina_pobocnice = tv.Value.ToString()
                            End If

                            If idx = 6 Then
                                promjer_pobocnice = tv.Value.ToString()
                            End If


                            idx += 1

                        Next
                        '-----------------------------Provjera decimalnih razdvojnika-------------------------
                        Dim decimalna_provjera As Double = 0.6
                        ' Formatting the constant 0.6 with the current culture gives "0.6" or
                        ' "0,6", so its second character is the decimal separator in use. All six
                        ' values are rewritten to that separator. Under a comma culture a stored
                        ' "12.5" becomes "12,5", which CType can then convert. The rewrite applies
                        ' to every field, including text tags and the point number.
                        If Mid$(decimalna_provjera.ToString, 2, 1) = "." Then
                            broj_tocke = broj_tocke.Replace(",", ".")
                            tip_visinske_kote = tip_visinske_kote.Replace(",", ".")
                            pozicija_kote = pozicija_kote.Replace(",", ".")
                            tip_objekta = tip_objekta.Replace(",", ".")
                            velicina_pobocnice = velicina_pobocnice.Replace(",", ".")
                            promjer_pobocnice = promjer_pobocnice.Replace(",", ".")
                        End If
                        ' The two tests exclude each other because the character can be only one
                        ' of them. Under a culture whose separator is neither a dot nor a comma,
                        ' neither branch runs and the values keep their stored form.
                        If Mid$(decimalna_provjera.ToString, 2, 1) = "," Then
                            broj_tocke = broj_tocke.Replace(".", ",")
                            tip_visinske_kote = tip_visinske_kote.Replace(".", ",")
                            pozicija_kote = pozicija_kote.Replace(".", ",")
                            tip_objekta = tip_objekta.Replace(".", ",")
                            velicina_pobocnice = velicina_pobocnice.Replace(".", ",")
                            promjer_pobocnice = promjer_pobocnice.Replace(".", ",")
                        End If

                        ' The level type is copied to a module-level field. The branches after the
                        ' drag test this copy, not tip_visinske_kote.
                        podatak_micanje_kota = tip_visinske_kote

                        '-------------------------TRAZENJE NIVE-----------------------------------------

                        Dim ss_ni As Bricscad.EditorInput.SelectionSet

                        ' Looks for the reference pointer of this profile: an ESSO_POINTER on the
                        ' same layer that carries "<layer>_N" XData. If several match, the last
                        ' one read wins. If none match, the pointer position stays at the origin
                        ' and the datum height at 0, and every elevation derived below is then
                        ' measured from there.
                        Dim ids_niv As New ObjectIdCollection

                        ' A VB array declared with upper bound 2 has three elements, and all three
                        ' are filled below. Adding a condition means raising the bound as well,
                        ' because a slot left unfilled would stay in the filter as a default
                        ' TypedValue.
                        Dim filter_niv(2) As Teigha.DatabaseServices.TypedValue
                        filter_niv.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.BlockName, "ESSO_POINTER"), 0)
                        filter_niv.SetValue(New Teigha.DatabaseServices.TypedValue(
                                 DxfCode.ExtendedDataRegAppName, br.Layer + "_N"), 1)
                        ' The layer condition is the exact layer name of the picked marker. Only a
                        ' pointer on the same layer as that marker can therefore supply the datum,
                        ' the scale and the height difference.
                        filter_niv.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.LayerName, dobri_pointer.Layer), 2)
                        Dim flt3 As New Bricscad.EditorInput.SelectionFilter(filter_niv)
                        ' The editor is fetched again from MdiActiveDocument rather than reusing
                        ' edt. Both refer to the same editor as long as the document active at the
                        ' pick is still active.
                        Dim ed3 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim pr3 As Bricscad.EditorInput.PromptSelectionResult
                        pr3 = ed3.SelectAll(flt3)

                        ' When nothing matches, the status is not OK and this block is skipped, so
                        ' the default values declared above stay in place.
                        If pr3.Status = Bricscad.EditorInput.PromptStatus.OK Then
                            ss_ni = pr3.Value
                            ' The selected ids are copied into an ObjectIdCollection and walked in
                            ' the order the selection returned them. When several pointers match,
                            ' that order decides which one's data remains.
                            ids_niv = New Teigha.DatabaseServices.ObjectIdCollection(ss_ni.GetObjectIds())
                            For Each oid In ids_niv
                                ' Pointers are only read, so they are opened ForRead. The CType
                                ' that follows depends on the block-name filter. An entity of
                                ' another class would make it throw, and the command would end
                                ' with nothing committed.
                                Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForRead)

                                Dim BT As BlockReference = CType(ent, BlockReference)
                                ' The pointer's insertion point is the zero of the elevation
                                ' scale. Every elevation computed after the drag is the vertical
                                ' distance from this Y plus the datum read from the pointer's
                                ' XData.
                                tocka_pointera_teksta = BT.Position
                                ' tocka_pointera_GLOBAL, VISINA_KOTE_P_GLOBAL and SKALA_MICANJE
                                ' are module-level copies of the pointer data, for use outside
                                ' this method.
                                tocka_pointera_GLOBAL = tocka_pointera_teksta

                                ' idz is reset for each pointer, so each buffer is read from its
                                ' own index 0. When several pointers match, the last pointer's
                                ' datum, scale and difference overwrite those of the earlier ones,
                                ' including the module-level copies.
                                Dim idz As Integer = 0
                                ' Index 1 holds the datum height, index 2 the scale and index 3
                                ' the height difference used by offset lines and labels. Indices 1
                                ' and 2 are converted straight from text by the current culture.
                                ' Only index 3 is first rewritten to the culture's decimal
                                ' separator.
                                Dim rb_niv As ResultBuffer =
            ent.GetXDataForApplication(br.Layer + "_N")
                                ' A matching pointer without this XData ends the whole command,
                                ' with the transaction disposed uncommitted. Unlike a picked
                                ' marker without XData, no new attempt is started and nothing is
                                ' reported to the user.
                                If rb_niv Is Nothing Then

                                    myTrans.Dispose()
                                    Exit Sub
                                Else
                                    ' Only indices 1 to 3 are used. A buffer that stops early
                                    ' leaves the later values as they were before, so a missing
                                    ' index 3 keeps the height difference at 0.1, or at the value
                                    ' read from an earlier pointer.
                                    For Each tv2 As TypedValue In rb_niv
                                        If idz = 1 Then
                                            ' Assigning the text to a Double converts it
                                            ' implicitly. Text that is not a number throws
                                            ' InvalidCastException, which leaves the Using block
                                            ' and discards everything, including the application
                                            ' registration above. The module copy
                                            ' VISINA_KOTE_P_GLOBAL is written in the same step, so
                                            ' it is set before any later failure.
                                            visina_ka_hidro1 = tv2.Value.ToString()
                                            VISINA_KOTE_P_GLOBAL = visina_ka_hidro1
                                        End If
                                        If idz = 2 Then
                                            ' The scale text is converted implicitly as well,
                                            ' under the same culture rules and with the same
                                            ' InvalidCastException on text that is not a number.
                                            Skala_za_micanje = tv2.Value.ToString()
                                            SKALA_MICANJE = Skala_za_micanje
                                        End If
                                        If idz = 3 Then
                                            ' The index-3 text gets its own separator check,
                                            ' because the rewrite applied to the marker's fields
                                            ' does not reach the pointer's values. Example: under
                                            ' a dot culture a stored "0,15" becomes "0.15" and
                                            ' converts to 0.15.
                                            Dim str_visinska_razlika_obrnuto = tv2.Value.ToString()
                                            Dim decimalna_provjera_2 As Double = 0.6
                                            If Mid$(decimalna_provjera_2.ToString, 2, 1) = "," Then
                                                str_visinska_razlika_obrnuto = str_visinska_razlika_obrnuto.Replace(".", ",")

                                            End If
                                            If Mid$(decimalna_provjera_2.ToString, 2, 1) = "." Then
                                                str_visinska_razlika_obrnuto = str_visinska_razlika_obrnuto.Replace(",", ".")

                                            End If
                                            ' CType from String follows the current culture. It
                                            ' throws InvalidCastException if the text is not a
                                            ' number, which ends the command with nothing
                                            ' committed.
                                            visinska_razlika_obrnuto = CType(str_visinska_razlika_obrnuto, Double)
                                        End If
                                        idz += 1
                                    Next
                                End If
                            Next
                        End If
                        '------------------------------------------------------------------------------------
                        Dim ss_K As Bricscad.EditorInput.SelectionSet

                        Dim ids_vr_kota As New ObjectIdCollection

                        ' Finds the ESSO_KT block of the same point. The filter lists the point
                        ' number as a second application name. The loop still compares the number
                        ' stored at index 1, so only a block whose stored number equals broj_tocke
                        ' sets tocka_okretista_kote, and with several such blocks the last one
                        ' wins.
                        Dim filter8(3) As Teigha.DatabaseServices.TypedValue
                        filter8.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.BlockName, "ESSO_KT"), 0)
                        filter8.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                        filter8.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.LayerName, dobri_pointer.Layer), 2)
                        filter8.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, broj_tocke), 3)
                        Dim flt8 As New Bricscad.EditorInput.SelectionFilter(filter8)
                        Dim ed8 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim pr8 As Bricscad.EditorInput.PromptSelectionResult
                        pr8 = ed8.SelectAll(flt8)

                        ' A status other than OK leaves tocka_okretista_kote at its default. No
                        ' message is shown and the command goes on to the next search.
                        If pr8.Status = Bricscad.EditorInput.PromptStatus.OK Then
                            ss_K = pr8.Value
                            ids_vr_kota = New Teigha.DatabaseServices.ObjectIdCollection(ss_K.GetObjectIds())
                            For Each oid In ids_vr_kota
                                Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForRead)

                                Dim BT As BlockReference = CType(ent, BlockReference)

                                Dim idb As Integer = 0
                                Dim rb_K As ResultBuffer =
            ent.GetXDataForApplication(br.Layer + "_P")
                                ' An ESSO_KT candidate that lacks the "<layer>_P" XData ends the
                                ' command uncommitted, even if another candidate would have
                                ' matched. No retry is offered, unlike the case of the picked
                                ' marker itself.
                                If rb_K Is Nothing Then

                                    myTrans.Dispose()
                                    Exit Sub
                                Else
                                    ' brojie_tocke is reset for each block, so a number read from
                                    ' one candidate never carries over into the comparison for the
                                    ' next.
                                    Dim brojie_tocke = ""
                                    For Each tv5 As TypedValue In rb_K
                                        If idb = 1 Then
                                            brojie_tocke = tv5.Value.ToString()
                                        End If

                                        idb += 1
                                    Next

                                    ' Only a block whose own stored number equals broj_tocke sets
                                    ' tocka_okretista_kote. That Y later feeds the TDIL, TDID and
                                    ' TDI labels and is passed to promjeni_podatke_ro, so when no
                                    ' block matches, all of these use the default described where
                                    ' the point is declared.
                                    If brojie_tocke = broj_tocke Then
                                        tocka_okretista_kote = BT.Position

                                    End If
                                End If
                            Next

                        End If

                        '------------------------------------------------------------------------------

                        '-----------------------------------------------------------------------------
                        '------------------------------------------------------------------------------

                        Dim ss_KU As Bricscad.EditorInput.SelectionSet

                        Dim ids_vr_ku As New ObjectIdCollection

                        Dim filterKU(3) As Teigha.DatabaseServices.TypedValue
                        filterKU.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.BlockName, "ESSO_KU"), 0)
                        filterKU.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                        filterKU.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.LayerName, dobri_pointer.Layer), 2)
                        filterKU.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, broj_tocke), 3)
                        Dim fltKU As New Bricscad.EditorInput.SelectionFilter(filterKU)
                        Dim edKU As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim prKU As Bricscad.EditorInput.PromptSelectionResult
                        prKU = edKU.SelectAll(fltKU)

                        If prKU.Status = Bricscad.EditorInput.PromptStatus.OK Then

                            ss_KU = prKU.Value
                            ids_vr_ku = New Teigha.DatabaseServices.ObjectIdCollection(ss_KU.GetObjectIds())


                            For Each oid In ids_vr_ku

                                Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForRead)

                                Dim BT As BlockReference = CType(ent, BlockReference)

                                Dim iddb As Integer = 0
                                Dim rb_KU As ResultBuffer =
            ent.GetXDataForApplication(br.Layer + "_P")

                                If rb_KU Is Nothing Then

                                    ' An ESSO_KU candidate without the XData ends the command
                                    ' before the drag, with nothing stored. The ESSO_KD and
                                    ' ESSO_KI searches below end the same way for their
                                    ' candidates.
                                    myTrans.Dispose()
                                    Exit Sub
                                Else
                                    Dim brojKU = ""
                                    For Each tv As TypedValue In rb_KU
                                        If iddb = 1 Then
                                            brojKU = tv.Value.ToString()
                                        End If

                                        iddb += 1
                                    Next

                                    If brojKU = broj_tocke Then

                                        tocka_ure = BT.Position
                                    End If

                                End If
                            Next

                        End If


                        '-----------------------------------------------------------------------------
                        '------------------------------------------------------------------------------
                        Dim ss_KD As Bricscad.EditorInput.SelectionSet

                        ' Same search for the ESSO_KD block of this point; the stored number at
                        ' index 1 must equal broj_tocke.
                        Dim ids_vr_kod As New ObjectIdCollection

                        Dim filterKD(3) As Teigha.DatabaseServices.TypedValue
                        filterKD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.BlockName, "ESSO_KD"), 0)
                        filterKD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                        filterKD.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.LayerName, dobri_pointer.Layer), 2)
                        filterKD.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, broj_tocke), 3)
                        Dim fltKD As New Bricscad.EditorInput.SelectionFilter(filterKD)
                        Dim edKD As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim prKD As Bricscad.EditorInput.PromptSelectionResult
                        prKD = edKD.SelectAll(fltKD)

                        If prKD.Status = Bricscad.EditorInput.PromptStatus.OK Then

                            ss_KD = prKD.Value
                            ids_vr_kod = New Teigha.DatabaseServices.ObjectIdCollection(ss_KD.GetObjectIds())

                            For Each oid In ids_vr_kod

                                Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForRead)

                                Dim BT As BlockReference = CType(ent, BlockReference)


                                Dim iddb As Integer = 0
                                Dim rb_KD As ResultBuffer =
            ent.GetXDataForApplication(br.Layer + "_P")

                                If rb_KD Is Nothing Then
                                    myTrans.Dispose()
                                    Exit Sub
                                Else
                                    Dim brojKD = ""
                                    For Each tv As TypedValue In rb_KD
                                        If iddb = 1 Then
                                            brojKD = tv.Value.ToString()
                                        End If

                                        iddb += 1
                                    Next

                                    If brojKD = broj_tocke Then

                                        tocka_odtoka = BT.Position
                                    End If

                                End If
                            Next

                        End If

                        '-------------------------------------------------------------
                        '------------------------------------------------------------------------------
                        Dim ss_KI As Bricscad.EditorInput.SelectionSet

                        ' Same search for the ESSO_KI block of this point; the stored number at
                        ' index 1 must equal broj_tocke.
                        Dim ids_vr_ki As New ObjectIdCollection

                        Dim filterKI(3) As Teigha.DatabaseServices.TypedValue
                        filterKI.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.BlockName, "ESSO_KI"), 0)
                        filterKI.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                        filterKI.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.LayerName, dobri_pointer.Layer), 2)
                        filterKI.SetValue(New Teigha.DatabaseServices.TypedValue(DxfCode.ExtendedDataRegAppName, broj_tocke), 3)
                        Dim fltKI As New Bricscad.EditorInput.SelectionFilter(filterKI)
                        Dim edKI As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim prKI As Bricscad.EditorInput.PromptSelectionResult
                        prKI = edKI.SelectAll(fltKI)

                        If prKI.Status = Bricscad.EditorInput.PromptStatus.OK Then

                            ss_KI = prKI.Value
                            ids_vr_ki = New Teigha.DatabaseServices.ObjectIdCollection(ss_KI.GetObjectIds())

                            For Each oid In ids_vr_ki

                                Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForRead)

                                Dim BT As BlockReference = CType(ent, BlockReference)

                                Dim iddb As Integer = 0
                                Dim rb_KI As ResultBuffer =
            ent.GetXDataForApplication(br.Layer + "_P")
                                If rb_KI Is Nothing Then
                                    myTrans.Dispose()
                                    Exit Sub
                                Else

                                    Dim brojKI = ""
                                    For Each tv As TypedValue In rb_KI
                                        If iddb = 1 Then
                                            brojKI = tv.Value.ToString()
                                        End If

                                        iddb += 1
                                    Next

                                    If brojKI = broj_tocke Then

                                        tocka_ulaza = BT.Position
                                    End If

                                End If
                            Next

                        End If


                        '----------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                        '-------------------KOTE TOCAKA UZDUZNOG PROFILA SVE----------------------------

                        If tip_visinske_kote = "KT" Then
                            ' A KT marker ends the command here, before any drag. End Using then
                            ' disposes the transaction without Commit, so an application name
                            ' registered above is dropped, and ESSULT14 is not called.
                            Exit Sub
                        End If

                        '----KOTE TOCAKA UZDUZNOG PROFILA NA NIVI---------
                        If tip_visinske_kote = "KN" Then

                            Dim ss_TN As Bricscad.EditorInput.SelectionSet

                            Dim ids_nivce As New ObjectIdCollection

                            ' This filter has no layer and no point-number condition, so every
                            ' LINE in the drawing that carries "<layer>_P" XData is read. Which
                            ' lines count is decided in the loop, by their position tag and by
                            ' where their ends lie relative to the marker.
                            Dim filtern(1) As Teigha.DatabaseServices.TypedValue
                            filtern.SetValue(New Teigha.DatabaseServices.TypedValue(
                                               DxfCode.Start, "Line,"), 0)
                            filtern.SetValue(New Teigha.DatabaseServices.TypedValue(
                                              DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                            Dim fltn As New Bricscad.EditorInput.SelectionFilter(filtern)
                            Dim edn As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            Dim prn As Bricscad.EditorInput.PromptSelectionResult
                            prn = edn.SelectAll(fltn)
                            ' When no LINE carries the application name, the whole scan is
                            ' skipped, including the field reset, and udubljenje_cijevi stays 0.
                            If prn.Status = PromptStatus.OK Then

                                ss_TN = prn.Value
                                ids_nivce = New Teigha.DatabaseServices.ObjectIdCollection(ss_TN.GetObjectIds())

                                ' These module-level fields are reset so nothing from an earlier
                                ' run or another level type is reused. A field stays 0 when no
                                ' line matches.
                                VARIJABLA_lls = 0
                                VARIJABLA_dls = 0
                                VARIJABLA_dlc_X = 0
                                VARIJABLA_glc_X = 0
                                VARIJABLA_dlc_Y = 0
                                VARIJABLA_glc_Y = 0
                                VARIJABLA_t1_X = 0
                                VARIJABLA_t1_Y = 0
                                VARIJABLA_t2_X = 0
                                VARIJABLA_t2_Y = 0

                                ' Lines are visited in selection order. With several DLC lines
                                ' ending on the marker, the values of the last matching one remain
                                ' in the module fields and in udubljenje_cijevi.
                                For Each oid In ids_nivce

                                    ' Before the drag every line is opened ForRead. The scans up
                                    ' to the jig only collect values and never change the drawing.
                                    Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForRead)

                                    ' The filter passes only LINE entities, so this cast holds for
                                    ' every result.
                                    Dim LI As Line = CType(ent, Line)

                                    '---------------------------------------------------------------------------

                                    Dim id As Integer = 0
                                    Dim rb_N As ResultBuffer =
                                    ent.GetXDataForApplication(br.Layer + "_P")
                                    ' A LINE that passes the filter but yields no buffer for the
                                    ' application ends the command here, before the drag. The
                                    ' transaction is disposed and nothing is kept.
                                    If rb_N Is Nothing Then
                                        myTrans.Dispose()
                                        Exit Sub
                                    Else

                                        ' br_slog and the other fields are shared by all
                                        ' iterations and never cleared. A line whose buffer has
                                        ' fewer than seven values therefore keeps the missing
                                        ' fields from the line read before it. Index 1 is the
                                        ' point number, 2 the position tag, 3 the size, 4 ID or
                                        ' OD, 5 the diameter difference and 6 the side.
                                        For Each tvn As TypedValue In rb_N

                                            ' Index 0 is the application name and has no branch,
                                            ' so only indices 1 to 6 are copied. Any value from
                                            ' index 7 onward is counted but not stored.
                                            If id = 1 Then
                                                br_slog = tvn.Value.ToString()
                                            End If
                                            If id = 2 Then
                                                pozicija_kote_L = tvn.Value.ToString()
                                            End If
                                            If id = 3 Then
                                                velicina_pobocnice_L = tvn.Value.ToString()
                                            End If
                                            If id = 4 Then
                                                materijal_cijevi = tvn.Value.ToString()
                                            End If
                                            If id = 5 Then
                                                promjer_pobocnice_L = tvn.Value.ToString()
                                            End If
                                            If id = 6 Then
                                                tip_strane = tvn.Value.ToString()
                                            End If

                                            id = id + 1

                                        Next
                                    End If
                                    Dim decimalna_provjera_1 As Double = 0.6
                                    ' The same separator rewrite as for the marker's fields is
                                    ' applied to each line's values. It runs before the tag test,
                                    ' so the size and difference strings are already in the
                                    ' current culture's format when CType converts them.
                                    If Mid$(decimalna_provjera_1.ToString, 2, 1) = "." Then
                                        br_slog = br_slog.Replace(",", ".")
                                        pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                        velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                        materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                        promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                        tip_strane = tip_strane.Replace(",", ".")

                                    End If
                                    If Mid$(decimalna_provjera_1.ToString, 2, 1) = "," Then
                                        br_slog = br_slog.Replace(".", ",")
                                        pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                        velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                        materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                        promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                        tip_strane = tip_strane.Replace(".", ",")
                                    End If

                                    ' Before the KN drag only DLC lines matter. Lines with every
                                    ' other tag are read and then dropped.
                                    If pozicija_kote_L = "DLC" Then

                                        ' Endpoints match by equality after rounding both sides to
                                        ' two decimals, so a line end within rounding distance of
                                        ' the marker counts as attached. Values that straddle a
                                        ' rounding step do not match: 1.004 and 1.006 become 1.00
                                        ' and 1.01. Math.Round sends a midpoint to the even digit.
                                        If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Then


                                            ' The DLC line ends on the marker, so its StartPoint
                                            ' is the far end. Its X and Y go to the dlc fields and
                                            ' its X to VARIJABLA_glc_X. This method only writes
                                            ' these module-level fields and never reads them back.
                                            VARIJABLA_dlc_X = LI.StartPoint.X
                                            VARIJABLA_dlc_Y = LI.StartPoint.Y
                                            VARIJABLA_glc_X = LI.StartPoint.X

                                            Dim tip_promjera_P As String = "ID"
                                            Dim razlika_promjera_P As String = "0"
                                            ' Any value other than ID or OD falls back to ID with
                                            ' a zero difference. After this, tip_promjera_P is
                                            ' always ID or OD.
                                            If materijal_cijevi = "ID" Or materijal_cijevi = "OD" Then


                                                ' For ID or OD the stored difference is kept as
                                                ' text. It is converted with CType when
                                                ' udubljenje_cijevi and VARIJABLA_glc_Y are
                                                ' computed, so a difference that is not a number
                                                ' throws there and the command ends with nothing
                                                ' committed.
                                                tip_promjera_P = materijal_cijevi
                                                razlika_promjera_P = promjer_pobocnice_L
                                            Else
                                                tip_promjera_P = "ID"
                                                razlika_promjera_P = "0"
                                            End If

                                            ' Stored sizes are in thousandths of a drawing unit,
                                            ' hence the 0.001 factor. Example: size 300 and
                                            ' difference 10 put the height 0.310 above the line
                                            ' start for ID. For OD it is 0.300 − 0.020 = 0.280,
                                            ' because the difference counts twice and is
                                            ' subtracted.
                                            udubljenje_cijevi = CType(razlika_promjera_P, Double) * 0.001
                                            VARIJABLA_glc_Y = LI.StartPoint.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) + (CType(razlika_promjera_P, Double) * 0.001))

                                            If tip_promjera_P = "ID" Then
                                                VARIJABLA_glc_Y = LI.StartPoint.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) + (CType(razlika_promjera_P, Double) * 0.001))
                                            End If
                                            If tip_promjera_P = "OD" Then
                                                VARIJABLA_glc_Y = LI.StartPoint.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) - (CType(razlika_promjera_P, Double) * 0.001 * 2))
                                            End If

                                        End If

                                    End If

                                Next

                            End If

                        End If

                        '------DOLANA KOTA
                        If tip_visinske_kote = "KD" Then

                            ' Before the drag, finds the LLS and DLS lines that start at the
                            ' marker's height, 0.1 to its left and right. Their end heights are
                            ' kept in VARIJABLA_lls and VARIJABLA_dls. These lines are also
                            ' filtered by the point number.
                            Dim ss_D_Z As Bricscad.EditorInput.SelectionSet

                            Dim ids_vr_dz As New ObjectIdCollection

                            Dim filterd(2) As Teigha.DatabaseServices.TypedValue
                            filterd.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                DxfCode.Start, "Line,"), 0)
                            filterd.SetValue(New Teigha.DatabaseServices.TypedValue(
                                              DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                            filterd.SetValue(New Teigha.DatabaseServices.TypedValue(
                                  DxfCode.ExtendedDataRegAppName, broj_tocke), 2)
                            Dim fltd As New Bricscad.EditorInput.SelectionFilter(filterd)
                            Dim edd As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            Dim prd As Bricscad.EditorInput.PromptSelectionResult
                            prd = edd.SelectAll(fltd)
                            If prd.Status = PromptStatus.OK Then

                                ss_D_Z = prd.Value
                                ids_vr_dz = New Teigha.DatabaseServices.ObjectIdCollection(ss_D_Z.GetObjectIds())

                                ' The ten fields are reset only when the search found something.
                                ' If no LINE passes the filter, this block is skipped and the
                                ' fields keep whatever an earlier run or branch left in them. The
                                ' resets in the KN and KU scans depend on their search in the same
                                ' way.
                                VARIJABLA_lls = 0
                                VARIJABLA_dls = 0
                                VARIJABLA_dlc_X = 0
                                VARIJABLA_glc_X = 0
                                VARIJABLA_dlc_Y = 0
                                VARIJABLA_glc_Y = 0
                                VARIJABLA_t1_X = 0
                                VARIJABLA_t1_Y = 0
                                VARIJABLA_t2_X = 0
                                VARIJABLA_t2_Y = 0

                                For Each oid In ids_vr_dz

                                    Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForRead)

                                    Dim LI As Line = CType(ent, Line)


                                    '---------------------------------------------------------------------------

                                    Dim id As Integer = 0
                                    Dim rb_N As ResultBuffer =
                                    ent.GetXDataForApplication(br.Layer + "_P")
                                    If rb_N Is Nothing Then
                                        myTrans.Dispose()
                                        Exit Sub
                                    Else

                                        For Each tvn In rb_N

                                            If id = 1 Then
                                                br_slog = tvn.Value.ToString()
                                            End If
                                            If id = 2 Then
                                                pozicija_kote_L = tvn.Value.ToString()
                                            End If
                                            If id = 3 Then
                                                velicina_pobocnice_L = tvn.Value.ToString()
                                            End If
                                            If id = 4 Then
                                                materijal_cijevi = tvn.Value.ToString()
                                            End If
                                            If id = 5 Then
                                                promjer_pobocnice_L = tvn.Value.ToString()
                                            End If
                                            If id = 6 Then
                                                tip_strane = tvn.Value.ToString()
                                            End If

                                            id = id + 1

                                        Next
                                    End If
                                    Dim decimalna_provjera_1 As Double = 0.6
                                    If Mid$(decimalna_provjera_1.ToString, 2, 1) = "." Then
                                        br_slog = br_slog.Replace(",", ".")
                                        pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                        velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                        materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                        promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                        tip_strane = tip_strane.Replace(",", ".")
                                    End If
                                    If Mid$(decimalna_provjera_1.ToString, 2, 1) = "," Then
                                        br_slog = br_slog.Replace(".", ",")
                                        pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                        velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                        materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                        promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                        tip_strane = tip_strane.Replace(".", ",")
                                    End If

                                    ' Before the KD drag the LLS and DLS tests look at StartPoint,
                                    ' because these lines begin next to the marker and run away
                                    ' from it.
                                    If pozicija_kote_L = "LLS" Then

                                        ' LLS starts 0.1 left of the marker and DLS 0.1 right of
                                        ' it, both at the marker's height.
                                        If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X - 0.1, 2) Then


                                            ' The far end's height is stored, not the start,
                                            ' because the start is the point beside the marker.
                                            ' With several matching LLS lines the last one read
                                            ' wins. With none, the field keeps the 0 set by the
                                            ' reset.
                                            VARIJABLA_lls = LI.EndPoint.Y

                                        End If

                                    End If

                                    If pozicija_kote_L = "DLS" Then

                                        ' The DLS test mirrors the LLS one and compares the start
                                        ' with the point 0.1 to the right. Example: a marker at X
                                        ' 50.00, Y 100.00 matches a start at 50.10, 100.00 after
                                        ' rounding.
                                        If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X + 0.1, 2) Then


                                            VARIJABLA_dls = LI.EndPoint.Y

                                        End If

                                    End If

                                Next

                            End If

                        End If

                        '---------UZVODNA KOTA---------------
                        If tip_visinske_kote = "KU" Then

                            ' A marker whose position is FIXEDFIRST is refused with a message.
                            ' Nothing is written, because the transaction is disposed without
                            ' Commit.
                            If pozicija_kote = "FIXEDFIRST" Then
                                ' The message tells the user that this elevation may not be
                                ' corrected here, and points to the command for moving several
                                ' elevations in the main channel. MsgBox blocks until OK is
                                ' pressed, and only then is the transaction disposed.
                                MsgBox("Nije dozvoljeno korigiranje kote uljeva racve, korigirajte željenu kotu " +
               "u glavnom kanalu pomoću naredbe ""Pomakni nekoliko visinskih kota""!",
               Buttons:=MsgBoxStyle.OkOnly,
               Title:="ESScad")
                                myTrans.Dispose()
                                Exit Sub
                            End If

                            ' Mirror of the KN search. Here the DLC line starts at the marker, so
                            ' its far end (EndPoint) is recorded instead of its start. This scan
                            ' does not reset the t1 and t2 fields.
                            Dim ss_U As Bricscad.EditorInput.SelectionSet

                            Dim ids_vr_U As New ObjectIdCollection

                            ' As in the KN scan, the filter uses only the entity type and the
                            ' application name. The layer and the point are not part of it, and a
                            ' line counts only through its position relative to the marker and its
                            ' tag.
                            Dim filter44(1) As Teigha.DatabaseServices.TypedValue
                            filter44.SetValue(New Teigha.DatabaseServices.TypedValue(
                                            DxfCode.Start, "Line,"), 0)
                            filter44.SetValue(New Teigha.DatabaseServices.TypedValue(
                                              DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                            Dim flt44 As New Bricscad.EditorInput.SelectionFilter(filter44)
                            Dim ed44 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            Dim pr44 As Bricscad.EditorInput.PromptSelectionResult
                            pr44 = ed44.SelectAll(flt44)
                            If pr44.Status = Bricscad.EditorInput.PromptStatus.OK Then

                                ss_U = pr44.Value
                                ids_vr_U = New Teigha.DatabaseServices.ObjectIdCollection(ss_U.GetObjectIds())

                                VARIJABLA_lls = 0
                                VARIJABLA_dls = 0
                                VARIJABLA_dlc_X = 0
                                VARIJABLA_glc_X = 0
                                VARIJABLA_dlc_Y = 0
                                VARIJABLA_glc_Y = 0


                                For Each oid In ids_vr_U

                                    Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForRead)

                                    Dim LI As Line = CType(ent, Line)

                                    '---------------------------------------------------------------------------

                                    Dim id As Integer = 0
                                    Dim rb_N As ResultBuffer =
                                          ent.GetXDataForApplication(br.Layer + "_P")
                                    If rb_N Is Nothing Then
                                        myTrans.Dispose()
                                        Exit Sub
                                    Else

                                        For Each tv44 In rb_N

                                            If id = 1 Then
                                                br_slog = tv44.Value.ToString()
                                            End If
                                            If id = 2 Then
                                                pozicija_kote_L = tv44.Value.ToString()
                                            End If
                                            If id = 3 Then
                                                velicina_pobocnice_L = tv44.Value.ToString()
                                            End If
                                            If id = 4 Then
                                                materijal_cijevi = tv44.Value.ToString()
                                            End If
                                            If id = 5 Then
                                                promjer_pobocnice_L = tv44.Value.ToString()
                                            End If
                                            If id = 6 Then
                                                tip_strane = tv44.Value.ToString()
                                            End If

                                            id = id + 1

                                        Next

                                    End If
                                    Dim decimalna_provjera_1 As Double = 0.6
                                    If Mid$(decimalna_provjera_1.ToString, 2, 1) = "." Then
                                        br_slog = br_slog.Replace(",", ".")
                                        pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                        velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                        materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                        promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                        tip_strane = tip_strane.Replace(",", ".")
                                    End If
                                    If Mid$(decimalna_provjera_1.ToString, 2, 1) = "," Then
                                        br_slog = br_slog.Replace(".", ",")
                                        pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                        velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                        materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                        promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                        tip_strane = tip_strane.Replace(".", ",")
                                    End If
                                    If pozicija_kote_L = "DLC" Then

                                        ' Matches on StartPoint because, for this level type, the
                                        ' DLC line leaves the marker rather than ending on it.
                                        If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Then


                                            ' Here the far end is EndPoint. Its X and Y fill the
                                            ' dlc fields, and its Y is the base for
                                            ' VARIJABLA_glc_Y.
                                            VARIJABLA_dlc_X = LI.EndPoint.X
                                            VARIJABLA_dlc_Y = LI.EndPoint.Y
                                            VARIJABLA_glc_X = LI.EndPoint.X

                                            Dim tip_promjera_P As String = "ID"
                                            Dim razlika_promjera_P As String = "0"
                                            ' The same ID/OD fallback as in the KN scan applies
                                            ' here. Any other type is handled as ID with a
                                            ' difference of 0, which makes udubljenje_cijevi 0 for
                                            ' that line.
                                            If materijal_cijevi = "ID" Or materijal_cijevi = "OD" Then


                                                tip_promjera_P = materijal_cijevi
                                                razlika_promjera_P = promjer_pobocnice_L
                                            Else
                                                tip_promjera_P = "ID"
                                                razlika_promjera_P = "0"
                                            End If

                                            ' udubljenje_cijevi is set only inside a matched DLC
                                            ' test, here and in the KN scan. The KD scan never
                                            ' sets it, and the value set here feeds the TDID and
                                            ' KTDID labels after the drag.
                                            udubljenje_cijevi = CType(razlika_promjera_P, Double) * 0.001
                                            VARIJABLA_glc_Y = LI.EndPoint.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) + (CType(razlika_promjera_P, Double) * 0.001))

                                            If tip_promjera_P = "ID" Then
                                                VARIJABLA_glc_Y = LI.EndPoint.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) + (CType(razlika_promjera_P, Double) * 0.001))
                                            End If
                                            If tip_promjera_P = "OD" Then
                                                ' Same OD rule as before the KN drag: size minus
                                                ' twice the difference, e.g. 0.300 − 0.020 = 0.280
                                                ' above the far end.
                                                VARIJABLA_glc_Y = LI.EndPoint.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) - (CType(razlika_promjera_P, Double) * 0.001 * 2))
                                            End If
                                        End If

                                    End If

                                Next

                            End If

                        End If

                        If tip_visinske_kote = "KT" Then

                            Dim ss_TN As Bricscad.EditorInput.SelectionSet

                            Dim ids_nivce As New ObjectIdCollection

                            Dim filtern(1) As Teigha.DatabaseServices.TypedValue
                            filtern.SetValue(New Teigha.DatabaseServices.TypedValue(
                                               DxfCode.Start, "Line,"), 0)
                            filtern.SetValue(New Teigha.DatabaseServices.TypedValue(
                                              DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                            Dim fltn As New Bricscad.EditorInput.SelectionFilter(filtern)
                            Dim edn As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                            Dim prn As Bricscad.EditorInput.PromptSelectionResult
                            prn = edn.SelectAll(fltn)
                            If prn.Status = PromptStatus.OK Then

                                ss_TN = prn.Value
                                ids_nivce = New Teigha.DatabaseServices.ObjectIdCollection(ss_TN.GetObjectIds())

                                VARIJABLA_lls = 0
                                VARIJABLA_dls = 0
                                VARIJABLA_dlc_X = 0
                                VARIJABLA_glc_X = 0
                                VARIJABLA_dlc_Y = 0
                                VARIJABLA_glc_Y = 0

                                For Each oid In ids_nivce

                                    Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForRead)

                                    Dim LI As Line = CType(ent, Line)

                                    '---------------------------------------------------------------------------

                                    Dim id As Integer = 0
                                    Dim rb_N As ResultBuffer =
                                    ent.GetXDataForApplication(br.Layer + "_P")
                                    If rb_N Is Nothing Then
                                        myTrans.Dispose()
                                        Exit Sub
                                    Else

                                        For Each tvn As TypedValue In rb_N

                                            If id = 1 Then
                                                br_slog = tvn.Value.ToString()
                                            End If
                                            If id = 2 Then
                                                pozicija_kote_L = tvn.Value.ToString()
                                            End If
                                            If id = 3 Then
                                                velicina_pobocnice_L = tvn.Value.ToString()
                                            End If
                                            If id = 4 Then
                                                materijal_cijevi = tvn.Value.ToString()
                                            End If
                                            If id = 5 Then
                                                promjer_pobocnice_L = tvn.Value.ToString()
                                            End If
                                            If id = 6 Then
                                                tip_strane = tvn.Value.ToString()
                                            End If

                                            id = id + 1

                                        Next
                                    End If
                                    Dim decimalna_provjera_1 As Double = 0.6
                                    If Mid$(decimalna_provjera_1.ToString, 2, 1) = "." Then
                                        br_slog = br_slog.Replace(",", ".")
                                        pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                        velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                        materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                        promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                        tip_strane = tip_strane.Replace(",", ".")
                                    End If
                                    If Mid$(decimalna_provjera_1.ToString, 2, 1) = "," Then
                                        br_slog = br_slog.Replace(".", ",")
                                        pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                        velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                        materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                        promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                        tip_strane = tip_strane.Replace(".", ",")
                                    End If

                                    If pozicija_kote_L = "TER" Then

                                        If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Then


                                            VARIJABLA_t1_X = LI.EndPoint.X
                                            VARIJABLA_t1_Y = LI.EndPoint.Y


                                        End If

                                        If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Then


                                            VARIJABLA_t2_X = LI.StartPoint.X
                                            VARIJABLA_t2_Y = LI.StartPoint.Y

                                        End If

                                    End If

                                    If pozicija_kote_L = "LLS" Then

                                        If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y - 0.15, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X - 0.1, 2) Then


                                            VARIJABLA_lls = LI.StartPoint.Y
                                        End If

                                    End If

                                    If pozicija_kote_L = "DLS" Then

                                        If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y - 0.15, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X + 0.1, 2) Then


                                            VARIJABLA_dls = LI.StartPoint.Y
                                        End If

                                    End If
                                Next
                            End If


                        End If


                        '------------------------------------------kontrola visine na legendi---------------------
                        '------------------------------------------------------------------------------------------------------------------------------------------------------

                        pozicija_micanje_kota = br.Position
                        ' Reset to 0 so only a value set during this drag passes the check after
                        ' the jig. The edits below run only when it is 1.
                        identifikator_micanje_kota = 0
                        ' Rollover is switched off for the drag and back on after it, and the
                        ' PointMonitor handler is attached only for the time of the jig. Both
                        ' pairs must stay wrapped around StartJig: the handler is removed and
                        ' rollover restored only after StartJig returns.
                        Call GASI_ROLLOVER()

                        ' The handler is attached to the editor of the document active at this
                        ' moment. It is removed from the same editor after the jig, and
                        ' RemoveHandler finds it because AddressOf on the same method gives an
                        ' equal delegate.
                        AddHandler Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.PointMonitor,
            AddressOf micanje_kota_monitor.OnPointMonitor

                        ' The jig is created without arguments. Before the call, this method
                        ' stores the marker's position in pozicija_micanje_kota. After it, the
                        ' method reads identifikator_micanje_kota, vrati_tocku_micanje_kota and
                        ' vrati_pad_micanje_kota, which it never assigns apart from resetting the
                        ' identifier to 0.
                        Dim jig_micanja As micanje_kota_draw_jig = New micanje_kota_draw_jig()
                        ' The rest of the edit, meaning the line and label updates and the move of
                        ' the marker, depends on the state left after StartJig returns. If
                        ' identifikator_micanje_kota is not 1 by then, control goes straight to
                        ' Commit with no drawing change other than a newly registered application
                        ' name, and ESSULT14 still runs.
                        jig_micanja.StartJig()

                        ' RemoveHandler has to name the same event and method as AddHandler. It
                        ' fetches the editor of MdiActiveDocument again, so both calls reach the
                        ' same editor only while the same document is active.
                        RemoveHandler Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.PointMonitor,
            AddressOf micanje_kota_monitor.OnPointMonitor

                        ' Rollover is restored after the handler is removed and before any drawing
                        ' change, so all the edits below run with rollover back on.
                        Call UKLJUCI_ROLLOVER()
                        '----------------------------------------------------------------------------------------------------
                        '----------------------------------------------------------------------------------------------------

                        If identifikator_micanje_kota = 1 Then

                            ' Turns the new drawing Y into an elevation: the datum height stored
                            ' on the reference pointer plus the vertical distance from that
                            ' pointer. Example: pointer at Y 100.00 with datum 250.00 and marker
                            ' dragged to Y 103.456 gives 253.456, rounded to 253.46.
                            ' vrati_tocku_micanje_kota.Y is the height the marker is moved to (see
                            ' the br.Position update below). The scale read from the pointer is
                            ' not part of this sum, so one drawing unit counts as one elevation
                            ' unit here.
                            prava_visina = CType(Math.Round(vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1, 2), Double)
                            ' The branch is chosen from the module copy podatak_micanje_kota. The
                            ' tests are separate Ifs, but one string can equal only one tag, so at
                            ' most one branch runs. A level type other than KN, KD or KU leaves
                            ' the marker where it was.
                            If podatak_micanje_kota = "KN" Then

                                '-------------------------NIVA CISTO DA PROVJERAM DA LI SE PRATI-----------

                                If pozicija_kote = "FIXEDLAST" Then
                                    ' For a FIXEDLAST marker, micanje_kote_dna and
                                    ' MICANJE_kote_uljeva run first with the pointer data and the
                                    ' new point. They run before the lines attached to this marker
                                    ' are changed.
                                    micanje_kote_dna(broj_tocke, br.Layer, visinska_razlika_obrnuto, tocka_pointera_teksta, visina_ka_hidro1, vrati_tocku_micanje_kota)
                                    MICANJE_kote_uljeva(broj_tocke, br.Layer, visinska_razlika_obrnuto, tocka_pointera_teksta, visina_ka_hidro1, vrati_tocku_micanje_kota)

                                End If

                                ' Rewrites every LINE of this profile that has an end on the
                                ' marker, at the offset its position tag implies. Lines are chosen
                                ' by tag and endpoint alone; the point number is not compared.
                                ' Every test uses br.Position, which still holds the old height at
                                ' this stage.
                                Dim ss5 As Bricscad.EditorInput.SelectionSet

                                Dim ids5 As New ObjectIdCollection

                                Dim filter5(1) As Teigha.DatabaseServices.TypedValue
                                filter5.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                     DxfCode.Start, "Line,"), 0)
                                filter5.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                      DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                                Dim flt5 As New Bricscad.EditorInput.SelectionFilter(filter5)
                                Dim ed5 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim pr5 As Bricscad.EditorInput.PromptSelectionResult
                                pr5 = ed5.SelectAll(flt5)
                                If pr5.Status = PromptStatus.OK Then

                                    ss5 = pr5.Value
                                    ids5 = New Teigha.DatabaseServices.ObjectIdCollection(ss5.GetObjectIds())


                                    For Each oid In ids5

                                        ' Each candidate line is opened ForWrite up front, because
                                        ' whether it will change is known only after its XData and
                                        ' ends have been read. Lines that end up unchanged are
                                        ' opened for write as well.
                                        Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForWrite)

                                        Dim LI As Line = CType(ent, Line)

                                        '---------------------------------------------------------------------------
                                        Dim idz As Integer = 0
                                        Dim rb_L_p As ResultBuffer =
                    ent.GetXDataForApplication(br.Layer + "_P")
                                        ' An exit here comes after the drag. It discards the lines
                                        ' already edited in this loop together with all other
                                        ' changes, and the marker keeps its old height.
                                        If rb_L_p Is Nothing Then
                                            myTrans.Dispose()
                                            Exit Sub
                                        Else

                                            ' The line's values replace those left from the
                                            ' previous line or from the scans before the drag.
                                            ' Only the indices present in this buffer are
                                            ' overwritten.
                                            For Each tvl_p In rb_L_p
                                                If idz = 1 Then
                                                    br_slog = tvl_p.Value.ToString()
                                                End If
                                                If idz = 2 Then
                                                    pozicija_kote_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 3 Then
                                                    velicina_pobocnice_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 4 Then
                                                    materijal_cijevi = tvl_p.Value.ToString()
                                                End If
                                                If idz = 5 Then
                                                    promjer_pobocnice_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 6 Then
                                                    tip_strane = tvl_p.Value.ToString()
                                                End If
                                                idz = idz + 1

                                            Next
                                        End If
                                        Dim decimalna_provjera_3 As Double = 0.6
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "." Then

                                            br_slog = br_slog.Replace(",", ".")
                                            pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                            materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                            tip_strane = tip_strane.Replace(",", ".")
                                        End If
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "," Then

                                            br_slog = br_slog.Replace(".", ",")
                                            pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                            materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                            tip_strane = tip_strane.Replace(".", ",")

                                        End If

                                        ' tip_promjera_P and razlika_promjera_P are worked out
                                        ' again for every line from that line's own values. Lines
                                        ' of different pipe types at the same marker therefore
                                        ' each keep their own offsets.
                                        Dim tip_promjera_P As String = "ID"
                                        Dim razlika_promjera_P As String = "0"
                                        If materijal_cijevi = "ID" Or materijal_cijevi = "OD" Then


                                            tip_promjera_P = materijal_cijevi
                                            razlika_promjera_P = promjer_pobocnice_L
                                        Else
                                            tip_promjera_P = "ID"
                                            razlika_promjera_P = "0"
                                        End If


                                        ' A DEBS line ends below the marker by the height
                                        ' difference plus the diameter difference, and it keeps
                                        ' that offset after the move. Example: marker Y 100.00,
                                        ' difference 0.10 and diameter difference 10 put the end
                                        ' at 99.89. Dragging the marker to 101.00 moves the end to
                                        ' 100.89.
                                        If pozicija_kote_L = "DEBS" Then

                                            If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y - visinska_razlika_obrnuto - CType(razlika_promjera_P, Double) * 0.001, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Then


                                                ' The new end keeps the marker's X and sets Z to 0.
                                                ' Its height comes from vrati_tocku_micanje_kota,
                                                ' not from br.Position, which has not moved yet.
                                                LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y - visinska_razlika_obrnuto - CType(razlika_promjera_P, Double) * 0.001, 0)

                                            End If

                                        End If

                                        ' The DLC line ends on the marker, so moving it changes
                                        ' its slope. The pipe record and the pipe label on
                                        ' "<layer>_T_CIJEVI" are updated with
                                        ' vrati_pad_micanje_kota. They are keyed by br_slog from
                                        ' the line's own XData.
                                        If pozicija_kote_L = "DLC" Then

                                            If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Then


                                                ' The end is placed exactly on the new marker point.
                                                ' The pipe record and label calls follow only a line
                                                ' that passed this test, so a DLC line not ending on
                                                ' the marker leaves its pipe data untouched.
                                                LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y, 0)
                                                promjeni_podatke_CIJEVI(br_slog, vrati_pad_micanje_kota, br.Layer)
                                                promjeni_podatke_tekst_CIJEVI(br_slog, vrati_pad_micanje_kota, br.Layer + "_T_CIJEVI")
                                            End If

                                        End If

                                        ' A DLC1 line ends below the marker by the diameter
                                        ' difference alone and keeps that gap; a difference of 10
                                        ' means 0.01 below.
                                        If pozicija_kote_L = "DLC1" Then

                                            If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y - CType(razlika_promjera_P, Double) * 0.001, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Then

                                                ' The gap is rebuilt from the line's own difference
                                                ' rather than measured. Example: a marker moved to
                                                ' 101.00 with a difference of 10 puts the end at
                                                ' 100.99.
                                                LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y - CType(razlika_promjera_P, Double) * 0.001, 0)

                                            End If

                                        End If

                                        If pozicija_kote_L = "GLC" Then

                                            ' VB And binds tighter than Or, so this reads as (ID
                                            ' height And same X) Or (OD height And same X). The ID
                                            ' height is marker + size. The OD height is marker +
                                            ' size − 2 × difference. The new end is placed by the
                                            ' same rule for the line's own type.
                                            If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y + CType(velicina_pobocnice_L, Double) * 0.001, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Or
                                   Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) - (CType(razlika_promjera_P, Double) * 0.001) * 2), 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Then

                                                ' For ID the end is placed at the marker plus the
                                                ' size alone, matching the first half of the
                                                ' acceptance test. Example: a size of 300 puts the
                                                ' end 0.30 above the new marker height.
                                                If tip_promjera_P = "ID" Then
                                                    LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y + ((CType(velicina_pobocnice_L, Double) * 0.001)), 0)
                                                End If
                                                ' For OD the end goes to marker + size − 2 ×
                                                ' difference. Size 300 and difference 10 put it 0.28
                                                ' above the new height.
                                                If tip_promjera_P = "OD" Then
                                                    LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) - ((CType(razlika_promjera_P, Double) * 0.001)) * 2), 0)

                                                End If

                                            End If

                                        End If

                                        ' GLC1 accepts marker + size + difference or marker + size
                                        ' − difference. Here the difference counts once, not twice
                                        ' as for GLC. Example: size 300 and difference 10 give
                                        ' 0.31 above for ID and 0.29 above for OD.
                                        If pozicija_kote_L = "GLC1" Then

                                            If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y + (CType(velicina_pobocnice_L, Double) * 0.001) + (CType(razlika_promjera_P, Double) * 0.001), 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Or
                                                 Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) - (CType(razlika_promjera_P, Double) * 0.001)), 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Then

                                                If tip_promjera_P = "ID" Then
                                                    LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y + (CType(velicina_pobocnice_L, Double) * 0.001) + (CType(razlika_promjera_P, Double) * 0.001), 0)
                                                End If
                                                If tip_promjera_P = "OD" Then
                                                    LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y + ((CType(velicina_pobocnice_L, Double) * 0.001) - (CType(razlika_promjera_P, Double) * 0.001)), 0)

                                                End If

                                            End If

                                        End If

                                    Next
                                End If

                                '---------------------------------VRATI TRAZENU KOTU POPVRSINE-UZDUZNI--------------------------------------

                                Dim ss555 As Bricscad.EditorInput.SelectionSet

                                ' TEXT labels of the profile. The filter passes only TEXT
                                ' entities, so the DBText cast below holds. A label is changed
                                ' only when its tag matches and its stored number br_slog equals
                                ' the marker's point number.
                                Dim ids555 As New ObjectIdCollection

                                Dim filter555(1) As Teigha.DatabaseServices.TypedValue
                                filter555.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                     DxfCode.Start, "Text,"), 0)
                                filter555.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                      DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                                Dim flt555 As New Bricscad.EditorInput.SelectionFilter(filter555)
                                Dim ed555 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim pr555 As Bricscad.EditorInput.PromptSelectionResult
                                pr555 = ed555.SelectAll(flt555)
                                If pr555.Status = PromptStatus.OK Then

                                    ss555 = pr555.Value
                                    ids555 = New Teigha.DatabaseServices.ObjectIdCollection(ss555.GetObjectIds())

                                    ' The TEXT filter returns only DBText entities. Each one is
                                    ' read position by position in the same way as the lines.
                                    For Each oid In ids555

                                        Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForWrite)

                                        Dim tx As DBText = CType(ent, DBText)
                                        Dim idz As Integer = 0
                                        Dim rb_L_p As ResultBuffer =
                    ent.GetXDataForApplication(br.Layer + "_P")
                                        If rb_L_p Is Nothing Then
                                            myTrans.Dispose()
                                            Exit Sub
                                        Else

                                            For Each tvl_p In rb_L_p
                                                If idz = 1 Then
                                                    br_slog = tvl_p.Value.ToString()
                                                End If
                                                If idz = 2 Then
                                                    pozicija_kote_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 3 Then
                                                    velicina_pobocnice_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 4 Then
                                                    materijal_cijevi = tvl_p.Value.ToString()
                                                End If
                                                If idz = 5 Then
                                                    promjer_pobocnice_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 6 Then
                                                    tip_strane = tvl_p.Value.ToString()
                                                End If
                                                idz = idz + 1

                                            Next
                                        End If
                                        Dim decimalna_provjera_3 As Double = 0.6
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "." Then

                                            br_slog = br_slog.Replace(",", ".")
                                            pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                            materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                            tip_strane = tip_strane.Replace(",", ".")
                                        End If
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "," Then

                                            br_slog = br_slog.Replace(".", ",")
                                            pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                            materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                            tip_strane = tip_strane.Replace(".", ",")

                                        End If


                                        If pozicija_kote_L = "TKN" And broj_tocke = br_slog Then

                                            ' Assigning a Double to TextString converts it with
                                            ' the current culture. The next line parses it back
                                            ' the same way and formats it to two decimals, so
                                            ' 253.456 becomes "253.46".
                                            tx.TextString = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1

                                            ' The second assignment parses back the text the first
                                            ' one produced, so both steps run under the same
                                            ' culture and the label ends with exactly two
                                            ' decimals.
                                            tx.TextString = Format(CType(tx.TextString, Double), "0.00")

                                        End If

                                        If pozicija_kote_L = "TDIL" And broj_tocke = br_slog Then

                                            ' The pointer Y and datum cancel out. What remains is
                                            ' the KT block's Y minus the new marker Y, plus the
                                            ' height difference and udubljenje_cijevi. Example: KT
                                            ' at 104.00, marker dragged to 101.00, difference 0.10
                                            ' and udubljenje 0.01 give 3.11.
                                            tx.TextString = tocka_okretista_kote.Y - tocka_pointera_teksta.Y + visina_ka_hidro1 - (vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1) + visinska_razlika_obrnuto + udubljenje_cijevi

                                            tx.TextString = Format(CType(tx.TextString, Double), "0.00")

                                        End If

                                        If pozicija_kote_L = "KTDIL" And broj_tocke = br_slog Then
                                            ' New elevation less the height difference and
                                            ' udubljenje_cijevi, e.g. 253.46 − 0.10 − 0.01 =
                                            ' 253.35.
                                            tx.TextString = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1 - visinska_razlika_obrnuto - udubljenje_cijevi


                                            tx.TextString = Format(CType(tx.TextString, Double), "0.00")

                                        End If


                                        If pozicija_kote_L = "PC" And broj_tocke = br_slog Then

                                            ' The PC label receives vrati_pad_micanje_kota,
                                            ' converted to text implicitly. round_posto then sets
                                            ' the number of decimals. With 3, a slope of 1.23456
                                            ' becomes "1.235".
                                            tx.TextString = vrati_pad_micanje_kota

                                            ' round_posto selects 2, 3 or 4 decimals. Any other
                                            ' value leaves the slope text as assigned, without
                                            ' formatting.
                                            If round_posto = 2 Then
                                                tx.TextString = Format(CType(tx.TextString, Double), "0.00")
                                            End If

                                            If round_posto = 3 Then
                                                tx.TextString = Format(CType(tx.TextString, Double), "0.000")
                                            End If

                                            If round_posto = 4 Then
                                                tx.TextString = Format(CType(tx.TextString, Double), "0.0000")
                                            End If

                                        End If

                                    Next

                                    '-----------UPISIVANJE REDOSLJED KANALA----------------------

                                    Dim nova_kota As String = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1
                                    ' nova_kota starts as the new elevation converted to text by
                                    ' the current culture. It is then parsed back and formatted to
                                    ' two decimals, so 98.0 becomes "98.00".
                                    nova_kota = Format(CType(nova_kota, Double), "0.00")
                                    ' promjeni_podatke_ro gets the point number, then the KT
                                    ' block's Y as plain drawing Y text, neither converted to an
                                    ' elevation nor formatted, then the new elevation and the tag.
                                    ' The call sits inside the text-search block, so when the
                                    ' drawing has no profile text it is not made at all.
                                    promjeni_podatke_ro(broj_tocke, CStr(tocka_okretista_kote.Y), nova_kota, "KN", br.Layer)
                                End If
                                ' The marker moves only after all the line and label matches
                                ' above. Those matches compare line ends against br.Position, so
                                ' moving the marker earlier would make every test look at the new
                                ' height and find nothing. X is kept and Z is forced to 0, so the
                                ' marker only moves vertically.
                                br.Position = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y, 0)


                                ' Shifts other longitudinal profiles that show the same point to
                                ' prava_visina. The KN and KD branches do this; the KU branch does
                                ' not.
                                pomakni_kote_ostalih_uzduznih(broj_tocke, br.Layer, "KN", prava_visina)

                            End If

                            ' The KD branch has no FIXEDLAST step. It changes only the LLS and DLS
                            ' lines and the TDI labels of this point before moving the marker and
                            ' shifting other profiles.
                            If podatak_micanje_kota = "KD" Then


                                ' After the drag, the LLS and DLS lines that start 0.1 left and
                                ' right of the marker get their start raised or lowered with it.
                                ' Their far ends stay where they are.
                                Dim ss_D_U As Bricscad.EditorInput.SelectionSet

                                Dim ids_vr_DU As New ObjectIdCollection

                                ' Unlike the KN and KU updates, this line search puts the point
                                ' number in the filter, so only lines tagged with this point are
                                ' read at all.
                                Dim filterdu(2) As Teigha.DatabaseServices.TypedValue
                                filterdu.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                    DxfCode.Start, "Line,"), 0)
                                filterdu.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                                filterdu.SetValue(New Teigha.DatabaseServices.TypedValue(
                                   DxfCode.ExtendedDataRegAppName, broj_tocke), 2)
                                Dim fltdu As New Bricscad.EditorInput.SelectionFilter(filterdu)
                                Dim eddu As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim prdu As Bricscad.EditorInput.PromptSelectionResult
                                prdu = eddu.SelectAll(fltdu)
                                ' When no line passes the filter this loop is skipped. The labels,
                                ' the marker and the other profiles are still processed.
                                If prdu.Status = PromptStatus.OK Then

                                    ss_D_U = prdu.Value
                                    ids_vr_DU = New Teigha.DatabaseServices.ObjectIdCollection(ss_D_U.GetObjectIds())

                                    For Each oid In ids_vr_DU

                                        Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForWrite)

                                        Dim LI As Line = CType(ent, Line)


                                        '---------------------------------------------------------------------------

                                        Dim id As Integer = 0
                                        Dim rb_N As ResultBuffer =
                                    ent.GetXDataForApplication(br.Layer + "_P")
                                        If rb_N Is Nothing Then
                                            myTrans.Dispose()
                                            Exit Sub
                                        Else
                                            For Each tv In rb_N

                                                If id = 1 Then
                                                    br_slog = tv.Value.ToString()
                                                End If
                                                If id = 2 Then
                                                    pozicija_kote_L = tv.Value.ToString()
                                                End If
                                                If id = 3 Then
                                                    velicina_pobocnice_L = tv.Value.ToString()
                                                End If
                                                If id = 4 Then
                                                    materijal_cijevi = tv.Value.ToString()
                                                End If
                                                If id = 5 Then
                                                    promjer_pobocnice_L = tv.Value.ToString()
                                                End If
                                                If id = 6 Then
                                                    tip_strane = tv.Value.ToString()
                                                End If

                                                id = id + 1

                                            Next
                                        End If
                                        Dim decimalna_provjera_1 As Double = 0.6
                                        If Mid$(decimalna_provjera_1.ToString, 2, 1) = "." Then
                                            br_slog = br_slog.Replace(",", ".")
                                            pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                            materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                            tip_strane = tip_strane.Replace(",", ".")
                                        End If
                                        If Mid$(decimalna_provjera_1.ToString, 2, 1) = "," Then
                                            br_slog = br_slog.Replace(".", ",")
                                            pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                            materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                            tip_strane = tip_strane.Replace(".", ",")
                                        End If

                                        If pozicija_kote_L = "LLS" Then

                                            If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X - 0.1, 2) Then


                                                ' The 0.1 offset is rebuilt from the marker's X, so
                                                ' the start stays exactly 0.1 to the left.
                                                LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X - 0.1, vrati_tocku_micanje_kota.Y, 0)

                                            End If

                                        End If

                                        If pozicija_kote_L = "DLS" Then

                                            If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X + 0.1, 2) Then


                                                ' As on the left side, the start is rebuilt from the
                                                ' marker's X, here 0.1 to the right, at the new
                                                ' height. Example: a marker at X 50.00 moved to Y
                                                ' 101.00 puts the start at 50.10, 101.00.
                                                LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X + 0.1, vrati_tocku_micanje_kota.Y, 0)

                                            End If

                                        End If

                                    Next


                                End If

                                ' TDI labels of this point, found by tag and with the point number
                                ' in the filter. The loop still compares br_slog with broj_tocke.
                                Dim ss_TD As Bricscad.EditorInput.SelectionSet

                                Dim ids_vr_TD As New ObjectIdCollection

                                Dim filterTD(2) As Teigha.DatabaseServices.TypedValue
                                filterTD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                    DxfCode.Start, "Text,"), 0)
                                filterTD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                                filterTD.SetValue(New Teigha.DatabaseServices.TypedValue(
                                   DxfCode.ExtendedDataRegAppName, broj_tocke), 2)
                                Dim fltTD As New Bricscad.EditorInput.SelectionFilter(filterTD)
                                Dim edTD As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim prTD As Bricscad.EditorInput.PromptSelectionResult
                                prTD = edTD.SelectAll(fltTD)
                                ' When no TDI text exists for this point, promjeni_podatke_ro is
                                ' not called either, since it sits inside this block. The marker
                                ' is still moved afterwards.
                                If prTD.Status = PromptStatus.OK Then

                                    ss_TD = prTD.Value
                                    ids_vr_TD = New Teigha.DatabaseServices.ObjectIdCollection(ss_TD.GetObjectIds())

                                    For Each oid In ids_vr_TD

                                        Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForWrite)

                                        Dim tx As DBText = CType(ent, DBText)
                                        Dim idz As Integer = 0
                                        Dim rb_L_p As ResultBuffer =
                    ent.GetXDataForApplication(br.Layer + "_P")
                                        If rb_L_p Is Nothing Then
                                            myTrans.Dispose()
                                            Exit Sub
                                        Else

                                            For Each tvl_p In rb_L_p
                                                If idz = 1 Then
                                                    br_slog = tvl_p.Value.ToString()
                                                End If
                                                If idz = 2 Then
                                                    pozicija_kote_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 3 Then
                                                    velicina_pobocnice_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 4 Then
                                                    materijal_cijevi = tvl_p.Value.ToString()
                                                End If
                                                If idz = 5 Then
                                                    promjer_pobocnice_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 6 Then
                                                    tip_strane = tvl_p.Value.ToString()
                                                End If
                                                idz = idz + 1

                                            Next
                                        End If
                                        Dim decimalna_provjera_3 As Double = 0.6
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "." Then

                                            br_slog = br_slog.Replace(",", ".")
                                            pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                            materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                            tip_strane = tip_strane.Replace(",", ".")
                                        End If
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "," Then

                                            br_slog = br_slog.Replace(".", ",")
                                            pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                            materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                            tip_strane = tip_strane.Replace(".", ",")

                                        End If

                                        ' Only the TDI tag is handled here. A label with any other
                                        ' tag, even one stored with this point number, is left as
                                        ' it is.
                                        If pozicija_kote_L = "TDI" And broj_tocke = br_slog Then

                                            ' The pointer Y and datum cancel out, leaving the KT
                                            ' block's Y minus the new marker Y. Example: 104.00 −
                                            ' 101.00 gives "3.00". Unlike TDIL, no height
                                            ' difference or udubljenje_cijevi is added here.
                                            tx.TextString = tocka_okretista_kote.Y - tocka_pointera_teksta.Y + visina_ka_hidro1 - (vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1)

                                            ' Example: a KT block at Y 104.00 and a marker dragged
                                            ' to 101.50 give "2.50".
                                            tx.TextString = Format(CType(tx.TextString, Double), "0.00")

                                        End If

                                    Next

                                    '-----------UPISIVANJE REDOSLJED KANALA----------------------

                                    Dim nova_kota As String = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1
                                    ' This is the same two-step conversion to a two-decimal string
                                    ' as in the KN branch. Example: 251.5 becomes "251.50".
                                    nova_kota = Format(CType(nova_kota, Double), "0.00")
                                    ' Same record update as the KN branch, tagged KD.
                                    promjeni_podatke_ro(broj_tocke, CStr(tocka_okretista_kote.Y), nova_kota, "KD", br.Layer)
                                End If
                                ' Moved last for the same reason as in the KN branch: the LLS and
                                ' DLS tests above compare against the old position.
                                br.Position = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y, 0)

                                ' This runs after the marker has moved. It uses prava_visina,
                                ' which was computed right after the drag and rounded to two
                                ' decimals.
                                pomakni_kote_ostalih_uzduznih(broj_tocke, br.Layer, "KD", prava_visina)

                            End If

                            ' Mirror of the KN update. These lines leave the marker, so their
                            ' StartPoint is matched and moved instead of the EndPoint. There is no
                            ' FIXEDLAST step here.
                            If podatak_micanje_kota = "KU" Then

                                Dim ss_U As Bricscad.EditorInput.SelectionSet

                                Dim ids_vr_U As New ObjectIdCollection

                                ' As in the KN update, the filter has no layer or point condition.
                                ' Matches rely on the line's tag and on where its start lies
                                ' relative to the marker's old position.
                                Dim filter44u(1) As Teigha.DatabaseServices.TypedValue
                                filter44u.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                DxfCode.Start, "Line,"), 0)
                                filter44u.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                                Dim flt44u As New Bricscad.EditorInput.SelectionFilter(filter44u)
                                Dim ed44u As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim pr44u As Bricscad.EditorInput.PromptSelectionResult
                                pr44u = ed44u.SelectAll(flt44u)
                                ' If no LINE carries the application name, no line changes, but
                                ' the label search below still runs.
                                If pr44u.Status = Bricscad.EditorInput.PromptStatus.OK Then

                                    ss_U = pr44u.Value
                                    ids_vr_U = New Teigha.DatabaseServices.ObjectIdCollection(ss_U.GetObjectIds())

                                    For Each oid In ids_vr_U

                                        Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForWrite)

                                        Dim LI As Line = CType(ent, Line)


                                        '---------------------------------------------------------------------------

                                        Dim id As Integer = 0
                                        Dim rb_N As ResultBuffer =
                                          ent.GetXDataForApplication(br.Layer + "_P")
                                        If rb_N Is Nothing Then
                                            myTrans.Dispose()
                                            Exit Sub
                                        Else
                                            For Each tv44u In rb_N

                                                If id = 1 Then
                                                    br_slog = tv44u.Value.ToString()
                                                End If
                                                If id = 2 Then
                                                    pozicija_kote_L = tv44u.Value.ToString()
                                                End If
                                                If id = 3 Then
                                                    velicina_pobocnice_L = tv44u.Value.ToString()
                                                End If
                                                If id = 4 Then
                                                    materijal_cijevi = tv44u.Value.ToString()
                                                End If
                                                If id = 5 Then
                                                    promjer_pobocnice_L = tv44u.Value.ToString()
                                                End If
                                                If id = 6 Then
                                                    tip_strane = tv44u.Value.ToString()
                                                End If

                                                id = id + 1

                                            Next
                                        End If
                                        Dim decimalna_provjera_1 As Double = 0.6
                                        If Mid$(decimalna_provjera_1.ToString, 2, 1) = "." Then
                                            br_slog = br_slog.Replace(",", ".")
                                            pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                            materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                            tip_strane = tip_strane.Replace(",", ".")
                                        End If
                                        If Mid$(decimalna_provjera_1.ToString, 2, 1) = "," Then
                                            br_slog = br_slog.Replace(".", ",")
                                            pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                            materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                            tip_strane = tip_strane.Replace(".", ",")
                                        End If

                                        Dim tip_promjera_P As String = "ID"
                                        Dim razlika_promjera_P As String = "0"
                                        If materijal_cijevi = "ID" Or materijal_cijevi = "OD" Then


                                            tip_promjera_P = materijal_cijevi
                                            razlika_promjera_P = promjer_pobocnice_L
                                        Else
                                            tip_promjera_P = "ID"
                                            razlika_promjera_P = "0"
                                        End If

                                        ' DEBS is tested here on StartPoint. Example: marker Y
                                        ' 100.00, height difference 0.10 and diameter difference 0
                                        ' match a start at 99.90, which a move to 101.00 takes to
                                        ' 100.90.
                                        If pozicija_kote_L = "DEBS" Then

                                            If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y - visinska_razlika_obrnuto - CType(razlika_promjera_P, Double) * 0.001, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Then

                                                ' Keeps the DEBS start below the marker by the
                                                ' height difference plus the diameter difference, as
                                                ' in the KN branch.
                                                LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y - visinska_razlika_obrnuto - CType(razlika_promjera_P, Double) * 0.001, 0)

                                            End If

                                        End If

                                        If pozicija_kote_L = "DLC" Then

                                            If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Then

                                                ' The slope of the DLC line changes with its start,
                                                ' so the pipe record and its label on
                                                ' "<layer>_T_CIJEVI" are updated here as well.
                                                LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y, 0)
                                                promjeni_podatke_CIJEVI(br_slog, vrati_pad_micanje_kota, br.Layer)
                                                promjeni_podatke_tekst_CIJEVI(br_slog, vrati_pad_micanje_kota, br.Layer + "_T_CIJEVI")
                                            End If

                                        End If

                                        If pozicija_kote_L = "DLC1" Then

                                            ' A DLC1 start sits below the marker by the diameter
                                            ' difference alone. Example: a marker at 100.00 with a
                                            ' difference of 20 matches a start at 99.98, and a
                                            ' move to 101.00 takes it to 100.98.
                                            If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y - CType(razlika_promjera_P, Double) * 0.001, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Then

                                                LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y - CType(razlika_promjera_P, Double) * 0.001, 0)

                                            End If

                                        End If

                                        If pozicija_kote_L = "GLC" Then

                                            ' The two GLC tests appear in the opposite order from
                                            ' the KN branch. And still binds before Or, so the
                                            ' accept rule is the same.
                                            If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y + CType(velicina_pobocnice_L, Double) * 0.001 - CType(razlika_promjera_P, Double) * 0.001 * 2, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Or
                                               Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y + CType(velicina_pobocnice_L, Double) * 0.001, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Then

                                                ' Placement for ID uses the size alone. Example: a
                                                ' size of 400 puts the start 0.40 above the new
                                                ' height.
                                                If tip_promjera_P = "ID" Then
                                                    LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y + CType(velicina_pobocnice_L, Double) * 0.001, 0)
                                                End If
                                                If tip_promjera_P = "OD" Then
                                                    ' For OD, size 400 and difference 15 give 0.400 −
                                                    ' 0.030 = 0.37 above the new height.
                                                    LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y + CType(velicina_pobocnice_L, Double) * 0.001 - CType(razlika_promjera_P, Double) * 0.001 * 2, 0)
                                                End If

                                            End If

                                        End If

                                        If pozicija_kote_L = "GLC1" Then

                                            ' As in the KN branch, GLC1 counts the diameter
                                            ' difference once, added for ID and subtracted for OD.
                                            If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y + (CType(velicina_pobocnice_L, Double) * 0.001 - CType(razlika_promjera_P, Double) * 0.001), 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Or
                                               Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y + CType(velicina_pobocnice_L, Double) * 0.001 + CType(razlika_promjera_P, Double) * 0.001, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Then

                                                ' For ID the start goes to size plus difference.
                                                ' Example: 0.400 + 0.015 = 0.415 above the new
                                                ' height.
                                                If tip_promjera_P = "ID" Then
                                                    LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y + (CType(velicina_pobocnice_L, Double) * 0.001 + CType(razlika_promjera_P, Double) * 0.001), 0)
                                                End If
                                                If tip_promjera_P = "OD" Then
                                                    LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y + (CType(velicina_pobocnice_L, Double) * 0.001 - CType(razlika_promjera_P, Double) * 0.001), 0)
                                                End If

                                            End If

                                        End If


                                    Next

                                End If

                                ' Unlike the KD text search, this filter does not include the
                                ' point number; the stored tag and number select the labels.
                                Dim ss_TU As Bricscad.EditorInput.SelectionSet

                                Dim ids_vr_TU As New ObjectIdCollection

                                Dim filterTU(1) As Teigha.DatabaseServices.TypedValue
                                filterTU.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                    DxfCode.Start, "Text,"), 0)
                                filterTU.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                                Dim fltTU As New Bricscad.EditorInput.SelectionFilter(filterTU)
                                Dim edTU As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim prTU As Bricscad.EditorInput.PromptSelectionResult
                                prTU = edTU.SelectAll(fltTU)
                                ' When no profile text exists, no label changes and
                                ' promjeni_podatke_ro is skipped. The marker is still moved after
                                ' this block.
                                If prTU.Status = PromptStatus.OK Then

                                    ss_TU = prTU.Value
                                    ids_vr_TU = New Teigha.DatabaseServices.ObjectIdCollection(ss_TU.GetObjectIds())

                                    For Each oid In ids_vr_TU

                                        Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForWrite)

                                        Dim tx As DBText = CType(ent, DBText)
                                        Dim idz As Integer = 0
                                        Dim rb_L_p As ResultBuffer =
                    ent.GetXDataForApplication(br.Layer + "_P")
                                        If rb_L_p Is Nothing Then
                                            myTrans.Dispose()
                                            Exit Sub
                                        Else

                                            For Each tvl_p In rb_L_p
                                                If idz = 1 Then
                                                    br_slog = tvl_p.Value.ToString()
                                                End If
                                                If idz = 2 Then
                                                    pozicija_kote_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 3 Then
                                                    velicina_pobocnice_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 4 Then
                                                    materijal_cijevi = tvl_p.Value.ToString()
                                                End If
                                                If idz = 5 Then
                                                    promjer_pobocnice_L = tvl_p.Value.ToString()
                                                End If
                                                If idz = 6 Then
                                                    tip_strane = tvl_p.Value.ToString()
                                                End If
                                                idz = idz + 1

                                            Next
                                        End If
                                        Dim decimalna_provjera_3 As Double = 0.6
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "." Then

                                            br_slog = br_slog.Replace(",", ".")
                                            pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                            materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                            tip_strane = tip_strane.Replace(",", ".")
                                        End If
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "," Then

                                            br_slog = br_slog.Replace(".", ",")
                                            pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                            materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                            tip_strane = tip_strane.Replace(".", ",")

                                        End If

                                        If pozicija_kote_L = "TKU" And broj_tocke = br_slog Then

                                            ' Same conversion as TKN: a culture-dependent Double
                                            ' to text, then parsed back and formatted to two
                                            ' decimals.
                                            tx.TextString = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1

                                            tx.TextString = Format(CType(tx.TextString, Double), "0.00")

                                        End If

                                        If pozicija_kote_L = "TDID" And broj_tocke = br_slog Then

                                            ' Same sum as TDIL: KT block Y minus new marker Y,
                                            ' plus the height difference and udubljenje_cijevi.
                                            tx.TextString = tocka_okretista_kote.Y - tocka_pointera_teksta.Y + visina_ka_hidro1 - (vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1) + visinska_razlika_obrnuto + udubljenje_cijevi

                                            tx.TextString = Format(CType(tx.TextString, Double), "0.00")

                                        End If

                                        If pozicija_kote_L = "KTDID" And broj_tocke = br_slog Then

                                            ' Same sum as KTDIL: new elevation less the height
                                            ' difference and udubljenje_cijevi.
                                            tx.TextString = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1 - visinska_razlika_obrnuto - udubljenje_cijevi

                                            tx.TextString = Format(CType(tx.TextString, Double), "0.00")

                                        End If

                                        If pozicija_kote_L = "PC" And broj_tocke = velicina_pobocnice_L Then

                                            tx.TextString = vrati_pad_micanje_kota

                                            If round_posto = 2 Then
                                                tx.TextString = Format(CType(tx.TextString, Double), "0.00")
                                            End If

                                            If round_posto = 3 Then
                                                tx.TextString = Format(CType(tx.TextString, Double), "0.000")
                                            End If

                                            If round_posto = 4 Then
                                                tx.TextString = Format(CType(tx.TextString, Double), "0.0000")
                                            End If

                                        End If

                                    Next

                                    '-----------UPISIVANJE REDOSLJED KANALA----------------------

                                    Dim nova_kota As String = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1
                                    ' Example: a new elevation of 97.2 becomes "97.20" before it
                                    ' is passed on.
                                    nova_kota = Format(CType(nova_kota, Double), "0.00")
                                    ' Same record update as the KN branch, tagged KU.
                                    promjeni_podatke_ro(broj_tocke, CStr(tocka_okretista_kote.Y), nova_kota, "KU", br.Layer)
                                End If
                                ' Moved after every line test for the same reason as in the KN
                                ' branch. No other profiles are shifted for this level type.
                                br.Position = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y, 0)

                            End If

                            If podatak_micanje_kota = "KT" Then

                                Dim ss_TN As Bricscad.EditorInput.SelectionSet

                                Dim ids_nivce As New ObjectIdCollection

                                Dim filtern(1) As Teigha.DatabaseServices.TypedValue
                                filtern.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                   DxfCode.Start, "Line,"), 0)
                                filtern.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                                Dim fltn As New Bricscad.EditorInput.SelectionFilter(filtern)
                                Dim edn As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim prn As Bricscad.EditorInput.PromptSelectionResult
                                prn = edn.SelectAll(fltn)
                                If prn.Status = PromptStatus.OK Then

                                    ss_TN = prn.Value
                                    ids_nivce = New Teigha.DatabaseServices.ObjectIdCollection(ss_TN.GetObjectIds())

                                    For Each oid In ids_nivce

                                        Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForWrite)

                                        Dim LI As Line = CType(ent, Line)

                                        '---------------------------------------------------------------------------

                                        Dim id As Integer = 0
                                        Dim rb_N As ResultBuffer =
                                    ent.GetXDataForApplication(br.Layer + "_P")
                                        If rb_N Is Nothing Then
                                            myTrans.Dispose()
                                            Exit Sub
                                        Else

                                            For Each tvn As TypedValue In rb_N

                                                If id = 1 Then
                                                    br_slog = tvn.Value.ToString()
                                                End If
                                                If id = 2 Then
                                                    pozicija_kote_L = tvn.Value.ToString()
                                                End If
                                                If id = 3 Then
                                                    velicina_pobocnice_L = tvn.Value.ToString()
                                                End If
                                                If id = 4 Then
                                                    materijal_cijevi = tvn.Value.ToString()
                                                End If
                                                If id = 5 Then
                                                    promjer_pobocnice_L = tvn.Value.ToString()
                                                End If
                                                If id = 6 Then
                                                    tip_strane = tvn.Value.ToString()
                                                End If

                                                id = id + 1

                                            Next
                                        End If
                                        Dim decimalna_provjera_1 As Double = 0.6
                                        If Mid$(decimalna_provjera_1.ToString, 2, 1) = "." Then
                                            br_slog = br_slog.Replace(",", ".")
                                            pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                            materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                            tip_strane = tip_strane.Replace(",", ".")
                                        End If
                                        If Mid$(decimalna_provjera_1.ToString, 2, 1) = "," Then
                                            br_slog = br_slog.Replace(".", ",")
                                            pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                            materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                            tip_strane = tip_strane.Replace(".", ",")
                                        End If

                                        If pozicija_kote_L = "LLS" Then

                                            If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y - 0.15, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X - 0.1, 2) Then


                                                LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X - 0.1, vrati_tocku_micanje_kota.Y - 0.15, 0)
                                            End If

                                        End If

                                        If pozicija_kote_L = "DLS" Then

                                            If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y - 0.15, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X + 0.1, 2) Then


                                                LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X + 0.1, vrati_tocku_micanje_kota.Y - 0.15, 0)
                                            End If

                                        End If

                                        If pozicija_kote_L = "SLS" Then

                                            If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Then


                                                LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y, 0)

                                            End If

                                        End If

                                        If pozicija_kote_L = "TER" Then

                                            If Math.Round(LI.StartPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.StartPoint.X, 2) = Math.Round(br.Position.X, 2) Then


                                                LI.StartPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y, 0)

                                            End If
                                            If Math.Round(LI.EndPoint.Y, 2) = Math.Round(br.Position.Y, 2) And Math.Round(LI.EndPoint.X, 2) = Math.Round(br.Position.X, 2) Then


                                                LI.EndPoint = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y, 0)

                                            End If
                                        End If

                                    Next

                                End If


                                Dim ss_T As Bricscad.EditorInput.SelectionSet

                                Dim ids_vr_Tx As New ObjectIdCollection

                                Dim filterTx(1) As Teigha.DatabaseServices.TypedValue
                                filterTx.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                    DxfCode.Start, "Text,"), 0)
                                filterTx.SetValue(New Teigha.DatabaseServices.TypedValue(
                                                  DxfCode.ExtendedDataRegAppName, br.Layer + "_P"), 1)
                                Dim fltTx As New Bricscad.EditorInput.SelectionFilter(filterTx)
                                Dim edTx As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
                                Dim prTx As Bricscad.EditorInput.PromptSelectionResult
                                prTx = edTx.SelectAll(fltTx)
                                If prTx.Status = PromptStatus.OK Then

                                    ss_T = prTx.Value
                                    ids_vr_Tx = New Teigha.DatabaseServices.ObjectIdCollection(ss_T.GetObjectIds())

                                    For Each oid In ids_vr_Tx

                                        Dim ent As Entity = myTrans.GetObject(oid, Teigha.DatabaseServices.OpenMode.ForWrite)

                                        Dim Tx As DBText = CType(ent, DBText)

                                        Dim idz As Integer = 0
                                        Dim rb_L_p_K As ResultBuffer =
                    ent.GetXDataForApplication(br.Layer + "_P")
                                        If rb_L_p_K Is Nothing Then
                                            myTrans.Dispose()
                                            Exit Sub
                                        Else

                                            For Each tvl_p_k In rb_L_p_K
                                                If idz = 1 Then
                                                    br_slog = tvl_p_k.Value.ToString()
                                                End If
                                                If idz = 2 Then
                                                    pozicija_kote_L = tvl_p_k.Value.ToString()
                                                End If
                                                If idz = 3 Then
                                                    velicina_pobocnice_L = tvl_p_k.Value.ToString()
                                                End If
                                                If idz = 4 Then
                                                    materijal_cijevi = tvl_p_k.Value.ToString()
                                                End If
                                                If idz = 5 Then
                                                    promjer_pobocnice_L = tvl_p_k.Value.ToString()
                                                End If
                                                If idz = 6 Then
                                                    tip_strane = tvl_p_k.Value.ToString()
                                                End If
                                                idz = idz + 1

                                            Next
                                        End If
                                        Dim decimalna_provjera_3 As Double = 0.6
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "." Then

                                            br_slog = br_slog.Replace(",", ".")
                                            pozicija_kote_L = pozicija_kote_L.Replace(",", ".")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(",", ".")
                                            materijal_cijevi = materijal_cijevi.Replace(",", ".")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(",", ".")
                                            tip_strane = tip_strane.Replace(",", ".")
                                        End If
                                        If Mid$(decimalna_provjera_3.ToString, 2, 1) = "," Then

                                            br_slog = br_slog.Replace(".", ",")
                                            pozicija_kote_L = pozicija_kote_L.Replace(".", ",")
                                            velicina_pobocnice_L = velicina_pobocnice_L.Replace(".", ",")
                                            materijal_cijevi = materijal_cijevi.Replace(".", ",")
                                            promjer_pobocnice_L = promjer_pobocnice_L.Replace(".", ",")
                                            tip_strane = tip_strane.Replace(".", ",")

                                        End If

                                        If pozicija_kote_L = "TKT" And broj_tocke = br_slog Then

                                            Tx.TextString = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1

                                            Tx.TextString = Format(CType(Tx.TextString, Double), "0.00")
                                        End If

                                        If pozicija_kote_L = "TDI" And broj_tocke = br_slog Then

                                            Tx.TextString = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1 - (tocka_odtoka.Y - tocka_pointera_teksta.Y + visina_ka_hidro1)

                                            Tx.TextString = Format(CType(Tx.TextString, Double), "0.00")
                                        End If

                                    Next
                                    '-----------UPISIVANJE REDOSLJED KANALA----------------------

                                    Dim nova_kota As String = vrati_tocku_micanje_kota.Y - tocka_pointera_teksta.Y + visina_ka_hidro1
                                    nova_kota = Format(CType(nova_kota, Double), "0.00")
                                    promjeni_podatke_ro(broj_tocke, nova_kota, CStr(tocka_ulaza.Y), "KT", br.Layer)
                                End If
                                br.Position = New Teigha.Geometry.Point3d(br.Position.X, vrati_tocku_micanje_kota.Y, 0)

                                pomakni_kote_ostalih_uzduznih(broj_tocke, br.Layer, "KT", prava_visina)


                            End If

                        End If
                    End If
                End If
                ' Commit stores the changes to lines, labels, marker and application registration
                ' together. Any path that skips this line keeps none of them.
                myTrans.Commit()
                ' Dispose right after Commit ends the transaction. End Using then calls Dispose
                ' again on the same object.
                myTrans.Dispose()
            End Using

            ' ESSULT14 runs after the transaction is closed, and only when the pick succeeded and
            ' no early exit was taken. It receives the point number and the channel number taken
            ' from the layer name.
            ess_v20_1.Class1.ESSULT14(broj_tocke, brojkanala_ku)
        Else
            ' Cancel and Error end the command without changes. Any other status also reaches the
            ' end without changes.
            If st_koje = Bricscad.EditorInput.PromptStatus.Cancel Then
                ' A cancelled pick returns at once, and ESSULT14 is reached only on the path where
                ' the pick succeeded.
                Exit Sub
            End If
            If st_koje = Bricscad.EditorInput.PromptStatus.Error Then
                Exit Sub
            End If
        End If


    End Sub


End Module
