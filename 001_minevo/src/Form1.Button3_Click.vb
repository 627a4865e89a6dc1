' Runs when Button3 is clicked. It checks the diameter text, copies three checkbox states onto the
' palette, hides the form, lets the user pick tagged lines, and rewrites their extended data from
' the values entered on the form. The work runs in two transactions in a fixed order. The first
' reads each picked pipe line's 31-slot group under the shared application name, keeps slots 9 to
' 28, refills slots 3 to 8 and 29 to 30 from the form, adds a second group named after the pipe
' id, and collects the ids in lista_kotiranih_cijevi. The second scans all tagged lines and texts
' on the pipe-text layer and rewrites the diameter or slope labels whose id is in that list. It
' needs the list built by the first, so the passes cannot be swapped.
Imports Teigha.DatabaseServices
Imports Teigha.DatabaseServices.Filters
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports System.Data.OleDb
Imports Teigha.GraphicsSystem

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Newtonsoft.Json


Imports System.Data.Common


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every value written to the drawing comes from the form's controls at click time, so the
    ''' whole edit uses one consistent set of inputs. The user's pick supplies the pipes, and a
    ''' drawing-wide search supplies their labels.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click


        ' IsNumeric follows the current culture, so "0,3" passes under a comma culture and fails
        ' under a dot one. On failure the handler returns before anything is hidden or changed.
        If Not IsNumeric(ComboBox3.Text) Then
            MsgBox("Krivo ste upisali promjer cijevi!", , "ElneVo - Upozorenje")
            Exit Sub
        End If

        ' The enabled state of CheckBox1 is copied to palette CheckBox3 only while
        ' b_crtanje_cijevi is True. Otherwise the palette box keeps whatever enabled state it
        ' already had.
        If b_crtanje_cijevi = True Then
            If CheckBox1.Enabled = True Then
                mypalleteWD.CheckBox3.Enabled = True
            Else
                mypalleteWD.CheckBox3.Enabled = False
            End If
        End If

        ' CheckBox2 and CheckBox3 are copied to palette CheckBox4 and CheckBox5 unconditionally,
        ' both enabled and checked states, so the palette shows what was chosen here.
        If CheckBox2.Enabled = True Then
            mypalleteWD.CheckBox4.Enabled = True
        Else
            mypalleteWD.CheckBox4.Enabled = False
        End If

        If CheckBox3.Enabled = True Then
            mypalleteWD.CheckBox5.Enabled = True
        Else
            mypalleteWD.CheckBox5.Enabled = False
        End If


        ' The checked states are copied even when the matching box is disabled, so a disabled but
        ' ticked box still ticks the palette box.
        If CheckBox1.Checked = True Then
            mypalleteWD.CheckBox3.Checked = True
        Else
            mypalleteWD.CheckBox3.Checked = False
        End If

        If CheckBox2.Checked = True Then
            mypalleteWD.CheckBox4.Checked = True
        Else
            mypalleteWD.CheckBox4.Checked = False
        End If

        If CheckBox3.Checked = True Then
            mypalleteWD.CheckBox5.Checked = True
        Else
            mypalleteWD.CheckBox5.Checked = False
        End If

        ' The form is hidden before GetSelection so the drawing is free for the user to pick in.
        ' It is not shown again by this handler.
        Me.Hide()

        ' Holds the id of every line rewritten in the first pass. The second pass uses it to find
        ' the labels that belong to those pipes, so it must be filled before the second
        ' transaction starts.
        Dim lista_kotiranih_cijevi As New List(Of String)

        Dim id_old As String = "0"
        Dim id As String = "0"

        ' These locals hold the fields read from one entity's group, by slot. They are declared
        ' outside both loops, so a group with fewer than 31 entries leaves its missing slots
        ' holding the previous entity's values, or "0" for the first entity.
        Dim udaljenost_od_vertikalne_koordinatne_osi As String = "0"
        Dim prosli_podatak_A As String = "0"
        Dim prosli_podatak_B As String = "0"
        Dim prosli_podatak_C As String = "0"
        Dim prosli_podatak_D As String = "0"
        Dim prosli_podatak_E As String = "0"
        Dim prosli_podatak_F As String = "0"
        Dim A As String = "0"
        Dim B As String = "0"
        Dim C As String = "0"
        Dim D As String = "0"
        Dim E1 As String = "0"
        Dim F As String = "0"
        Dim G As String = "0"
        Dim H As String = "0"
        Dim I As String = "0"
        Dim J As String = "0"
        Dim K As String = "0"
        Dim L As String = "0"
        Dim M As String = "0"
        Dim N As String = "0"
        Dim O As String = "0"
        Dim P As String = "0"
        Dim Q As String = "0"
        Dim R As String = "0"
        Dim S As String = "0"
        Dim T As String = "0"
        Dim U As String = "0"


        ' Receives slot 10. It is written back unchanged, apart from the separator conversion, as
        ' the slot-10 value.
        Dim a_global1 As String = "0"

        Dim acDocMgr As Bricscad.ApplicationServices.DocumentCollection
        Dim acDoc As Bricscad.ApplicationServices.Document

        ' All work targets the active document. Both transactions and the editor prompts below use
        ' its database and editor.
        acDocMgr = Bricscad.ApplicationServices.Application.DocumentManager
        acDoc = acDocMgr.MdiActiveDocument

        Dim acDocDb As Teigha.DatabaseServices.Database
        acDocDb = acDoc.Database

        Dim acTransV As Teigha.DatabaseServices.Transaction
        ' All writes of the first pass happen in this transaction and become visible only at the
        ' Commit after the selection loop.
        acTransV = acDocDb.TransactionManager.StartTransaction

        ' Start a transaction
        Using acTransV

            Dim id_odabranih As New Teigha.DatabaseServices.ObjectIdCollection
            'define an array of type typedvalue
            Dim args_menu(1) As Teigha.DatabaseServices.TypedValue
            'define the different arguments from the ActiveX / LSP command
            args_menu.SetValue(New Teigha.DatabaseServices.TypedValue(0, "Line,"), 0)
            ' Only Line entities carrying XData under ElneVo can be picked. Other entities are
            ' left out of the selection rather than rejected later.
            args_menu.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "ESScad"), 1)
            'define the selection with filter
            Dim selres As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(args_menu)
            'define the editor
            Dim acDocEd As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            ' Prompts the user to pick. Because the filter requires the application's group, lines
            ' without it cannot be picked at all.
            Dim selRes1 As Bricscad.EditorInput.PromptSelectionResult = acDocEd.GetSelection(selres)
            ' A cancelled or empty pick skips the loop. The empty transaction is still committed
            ' and the second pass still runs, but with an empty id list it changes no labels.
            If selRes1.Status = Bricscad.EditorInput.PromptStatus.OK Then
                Dim selSet As Bricscad.EditorInput.SelectionSet = selRes1.Value
                ' The ids are copied into an ObjectIdCollection before the loop, so the loop does
                ' not depend on the selection set afterwards.
                id_odabranih = New Teigha.DatabaseServices.ObjectIdCollection(selSet.GetObjectIds())

                For Each obj In id_odabranih

                    Dim objLn As Teigha.DatabaseServices.Entity
                    ' Opened for write because both XData groups are replaced further down in the
                    ' same iteration.
                    objLn = acTransV.GetObject(obj, Teigha.DatabaseServices.OpenMode.ForWrite)

                    ' The application table is opened again on every pass through the loop.
                    ' ElneVo is registered at most once, because Has becomes true after the
                    ' first Add.
                    Dim regAppTable As Teigha.DatabaseServices.RegAppTable = acTransV.GetObject(acDocDb.RegAppTableId, Teigha.DatabaseServices.OpenMode.ForRead)

                    ' Add new application name if necessary

                    If Not regAppTable.Has("ESScad") Then

                        ' UpgradeOpen switches the table, opened for read, to write so the new
                        ' record can be added. AddNewlyCreatedDBObject then ties the record to
                        ' this transaction, so it is committed or aborted with the rest.
                        regAppTable.UpgradeOpen()
                        Dim regAppTableRecord As New Teigha.DatabaseServices.RegAppTableRecord
                        regAppTableRecord.Name = "ESScad"
                        regAppTable.Add(regAppTableRecord)
                        acTransV.AddNewlyCreatedDBObject(regAppTableRecord, True)

                    End If

                    ' The filter already admits only lines. This check also gives the typed acLn
                    ' reference.
                    If TypeOf objLn Is Teigha.DatabaseServices.Line Then

                        Dim acLn As Teigha.DatabaseServices.Line = objLn

                        ' The counter is reset per line so slot numbering restarts for each
                        ' entity's group.
                        Dim brojac_xdata As Integer = 0

                        ' Get the XData for the application "ESScad"

                        Dim resBuf As Teigha.DatabaseServices.ResultBuffer = objLn.GetXDataForApplication("ESScad")

                        ' A picked line with no group stops the whole handler. Disposing the
                        ' transaction without Commit aborts it, so changes already made to earlier
                        ' lines in this pass are discarded and the second pass never runs.
                        If resBuf Is Nothing Then

                            ' Exit if no XData was read
                            regAppTable.Dispose()
                            acTransV.Dispose()
                            Exit Sub

                        End If

                        ' brojac_xdata starts at 0 on the 1001 application-name entry, so brojac_xdata matches the slot
                        ' index used when the buffer is rebuilt below. Slot 1 is the id, slot 2
                        ' the entity kind, and slots 3 to 30 the fields. Slots past 30 are
                        ' ignored.
                        For Each tval As TypedValue In resBuf

                            ' Slot 0 is the application-name entry and is skipped. Each later slot
                            ' is converted with ToString, so numeric entries arrive as text in the
                            ' current culture's format.
                            If brojac_xdata = 1 Then
                                id = tval.Value.ToString
                            End If
                            If brojac_xdata = 2 Then
                                A = tval.Value.ToString
                            End If
                            If brojac_xdata = 3 Then
                                udaljenost_od_vertikalne_koordinatne_osi = tval.Value.ToString
                            End If
                            If brojac_xdata = 4 Then
                                prosli_podatak_A = tval.Value.ToString
                            End If
                            If brojac_xdata = 5 Then
                                prosli_podatak_B = tval.Value.ToString
                            End If
                            If brojac_xdata = 6 Then
                                prosli_podatak_C = tval.Value.ToString
                            End If
                            If brojac_xdata = 7 Then
                                prosli_podatak_D = tval.Value.ToString
                            End If
                            If brojac_xdata = 8 Then
                                prosli_podatak_E = tval.Value.ToString
                            End If
                            If brojac_xdata = 9 Then
                                prosli_podatak_F = tval.Value.ToString
                            End If
                            If brojac_xdata = 10 Then
                                a_global1 = tval.Value.ToString
                            End If
                            If brojac_xdata = 11 Then
                                B = tval.Value.ToString
                            End If
                            If brojac_xdata = 12 Then
                                C = tval.Value.ToString
                            End If
                            If brojac_xdata = 13 Then
                                D = tval.Value.ToString
                            End If
                            If brojac_xdata = 14 Then
                                E1 = tval.Value.ToString
                            End If
                            If brojac_xdata = 15 Then
                                F = tval.Value.ToString
                            End If
                            If brojac_xdata = 16 Then
                                G = tval.Value.ToString
                            End If
                            If brojac_xdata = 17 Then
                                H = tval.Value.ToString
                            End If
                            If brojac_xdata = 18 Then
                                I = tval.Value.ToString
                            End If
                            If brojac_xdata = 19 Then
                                J = tval.Value.ToString
                            End If
                            If brojac_xdata = 20 Then
                                K = tval.Value.ToString
                            End If
                            If brojac_xdata = 21 Then
                                L = tval.Value.ToString
                            End If
                            If brojac_xdata = 22 Then
                                M = tval.Value.ToString
                            End If
                            If brojac_xdata = 23 Then
                                N = tval.Value.ToString
                            End If
                            If brojac_xdata = 24 Then
                                O = tval.Value.ToString
                            End If
                            If brojac_xdata = 25 Then
                                P = tval.Value.ToString
                            End If
                            If brojac_xdata = 26 Then
                                Q = tval.Value.ToString
                            End If
                            If brojac_xdata = 27 Then
                                R = tval.Value.ToString
                            End If
                            If brojac_xdata = 28 Then
                                S = tval.Value.ToString
                            End If
                            If brojac_xdata = 29 Then
                                T = tval.Value.ToString
                            End If
                            If brojac_xdata = 30 Then
                                U = tval.Value.ToString
                            End If
                            ' The counter advances once per entry. Entries past slot 30 only
                            ' advance it and are never stored.
                            brojac_xdata = brojac_xdata + 1

                        Next tval


                        ' Formatting 0.6 with the current culture gives "0.6" or "0,6", so the
                        ' second character is the culture's decimal separator. Every field read
                        ' above is then rewritten to use it. For example, a stored "12.5" becomes
                        ' "12,5" under a comma culture. Field values written back later, except the
                        ' note, carry this converted separator, not the one originally stored.
                        Dim napomena_izvorna As String = Q
                        Dim dec_sep = 0.6

                        ' Mid is 1-based, so position 2 is the character right after the leading
                        ' zero.
                        Dim result_dec_sep = Mid(dec_sep.ToString, 2, 1)

                        ' The two branches are exclusive. If the culture's separator is neither
                        ' "." nor ",", every field keeps its stored text.
                        If result_dec_sep = "." Then

                            A = A.Replace(",", ".")
                            udaljenost_od_vertikalne_koordinatne_osi = udaljenost_od_vertikalne_koordinatne_osi.Replace(",", ".")
                            prosli_podatak_A = prosli_podatak_A.Replace(",", ".")
                            prosli_podatak_B = prosli_podatak_B.Replace(",", ".")
                            prosli_podatak_C = prosli_podatak_C.Replace(",", ".")
                            prosli_podatak_D = prosli_podatak_D.Replace(",", ".")
                            prosli_podatak_E = prosli_podatak_E.Replace(",", ".")
                            prosli_podatak_F = prosli_podatak_F.Replace(",", ".")
                            a_global1 = a_global1.Replace(",", ".")
                            B = B.Replace(",", ".")
                            C = C.Replace(",", ".")
                            D = D.Replace(",", ".")
                            E1 = E1.Replace(",", ".")
                            F = F.Replace(",", ".")
                            G = G.Replace(",", ".")
                            H = H.Replace(",", ".")
                            I = I.Replace(",", ".")
                            J = J.Replace(",", ".")
                            K = K.Replace(",", ".")
                            L = L.Replace(",", ".")
                            M = M.Replace(",", ".")
                            N = N.Replace(",", ".")
                            O = O.Replace(",", ".")
                            P = P.Replace(",", ".")
                            Q = Q.Replace(",", ".")
                            R = R.Replace(",", ".")
                            S = S.Replace(",", ".")
                            T = T.Replace(",", ".")
                            U = U.Replace(",", ".")

                        End If

                        ' The replacement is applied to text fields too, so any dot inside the
                        ' kind in slot 2 or the note is also swapped before the comparison with
                        ' "CIJEV".
                        If result_dec_sep = "," Then

                            A = A.Replace(".", ",")
                            udaljenost_od_vertikalne_koordinatne_osi = udaljenost_od_vertikalne_koordinatne_osi.Replace(".", ",")
                            prosli_podatak_A = prosli_podatak_A.Replace(".", ",")
                            prosli_podatak_B = prosli_podatak_B.Replace(".", ",")
                            prosli_podatak_C = prosli_podatak_C.Replace(".", ",")
                            prosli_podatak_D = prosli_podatak_D.Replace(".", ",")
                            prosli_podatak_E = prosli_podatak_E.Replace(".", ",")
                            prosli_podatak_F = prosli_podatak_F.Replace(".", ",")
                            a_global1 = a_global1.Replace(".", ",")
                            B = B.Replace(".", ",")
                            C = C.Replace(".", ",")
                            D = D.Replace(".", ",")
                            E1 = E1.Replace(".", ",")
                            F = F.Replace(".", ",")
                            G = G.Replace(".", ",")
                            H = H.Replace(".", ",")
                            I = I.Replace(".", ",")
                            J = J.Replace(".", ",")
                            K = K.Replace(".", ",")
                            L = L.Replace(".", ",")
                            M = M.Replace(".", ",")
                            N = N.Replace(".", ",")
                            O = O.Replace(".", ",")
                            P = P.Replace(".", ",")
                            Q = Q.Replace(".", ",")
                            R = R.Replace(".", ",")
                            S = S.Replace(".", ",")
                            T = T.Replace(".", ",")
                            U = U.Replace(".", ",")

                        End If

                        ' Only entities tagged "CIJEV" in slot 2 are rewritten and recorded. Other
                        ' ElneVo lines are left unchanged.
                        If A = "CIJEV" Then

                            ' The id is recorded before the rewrite. A pipe picked here therefore
                            ' has its labels updated in the second pass even if no field changes.
                            lista_kotiranih_cijevi.Add(id)

                            Dim regAppName As String = "ESScad"
                            Dim customerID As String = id

                            Dim cijev As String = "CIJEV"


                            ' An empty zone is replaced by "#" on the form itself. The placeholder
                            ' is written to slot 3 and stays in the combo box for later clicks.
                            If ComboBox1.Text = "" Then
                                ComboBox1.Text = "#"
                            End If


                            ' Zone, material and profile are taken as typed. The profile passed
                            ' the IsNumeric check at the start and is stored as text without
                            ' separator conversion.
                            Dim zona As String = ComboBox1.Text
                            Dim materijal As String = ComboBox2.Text
                            Dim profil As String = ComboBox3.Text
                            ' NumericUpDown1 gives the slot-6 value. The same control supplies the
                            ' SN figure in the diameter label of the second pass, so both always
                            ' agree.
                            Dim duljina As String = NumericUpDown1.Value.ToString
                            ' Slot 28 is carried over from the stored group, after separator
                            ' conversion, and is written back as slot 28.
                            Dim duljina_zaokruzenje As String = S
                            Dim nagib As String = "0"

                            ' The slope mode is coded 0, 1 or 2 from three radio buttons. With
                            ' none checked it stays "0", the same as RadioButton1.
                            If RadioButton1.Checked = True Then
                                nagib = "0"
                            End If
                            If RadioButton2.Checked = True Then
                                nagib = "1"
                            End If
                            If RadioButton3.Checked = True Then
                                nagib = "2"
                            End If

                            ' NumericUpDown2 gives the slot-8 value. The second pass also writes
                            ' it into the slope label with a "%" sign.
                            Dim nagib_vrijednost As String = NumericUpDown2.Value.ToString

                            ' Slot 9 is carried over into slot 9. From here to the note, every
                            ' stored slot from 9 to 26 maps back to the same slot number.
                            Dim smjer_nadvisenja As String = prosli_podatak_F

                            Dim udaljenost_od_vertikalne_koordinatne_osi_L As String = a_global1
                            Dim udaljenost_od_koord_metode_uzduz As String = B
                            Dim udaljenost_od_koord_metode_popreko As String = C
                            Dim udaljenost_od_koordinatnog_sustava_reperne_tocke As String = D

                            Dim preko_gornji_rub_novog_tla_L As String = E1
                            Dim elev_gornjeg_ruba_novog_tla_L As String = F

                            Dim preko_donji_rub_novog_tla_L As String = G
                            Dim elev_donjeg_ruba_novog_tla_L As String = H

                            Dim udaljenost_od_vertikalne_koordinatne_osi_D As String = I
                            Dim udaljenost_od_koord_metode_uzduz_D As String = J
                            Dim udaljenost_od_koord_metode_popreko_D As String = K
                            Dim udaljenost_od_koordinatnog_sustava_reperne_tocke_D As String = L

                            Dim preko_gornji_rub_novog_tla_D As String = M
                            Dim elev_gornjeg_ruba_novog_tla_D As String = N

                            Dim preko_donji_rub_novog_tla_D As String = O
                            Dim elev_donjeg_ruba_novog_tla_D As String = P

                            ' The note uses the copy taken before separator conversion, so text
                            ' such as "see 2.1" keeps its dot under a comma culture.
                            Dim napomena As String = napomena_izvorna

                            Dim refID As String = "ID"

                            ' The reference type defaults to "ID". Only RadioButton5 changes it to
                            ' "OD", so with neither button checked the slot still says "ID".
                            If RadioButton4.Checked = True Then
                                refID = "ID"
                            End If

                            If RadioButton5.Checked = True Then
                                refID = "OD"
                            End If

                            ' NumericUpDown3 gives the reference value for slot 29. The value is
                            ' formatted in the current culture.
                            Dim refX As String = NumericUpDown3.Value.ToString

                            ' args(30) has 31 entries, indices 0 to 30, matching the 31 slots read
                            ' above. A group written here is read back with the same numbering.
                            Dim args(30) As Teigha.DatabaseServices.TypedValue
                            'define the different arguments from the ActiveX / LSP command
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1001, regAppName), 0)
                            ' Slot 1 keeps the stored id and slot 2 writes the literal kind. The
                            ' id links this line to its labels and to the per-id group added
                            ' below.
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, customerID), 1)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, cijev), 2)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, zona), 3)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, materijal), 4)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, profil), 5)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, duljina), 6)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, nagib), 7)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, nagib_vrijednost), 8)
                            ' Slots 9 to 28 reproduce the stored values in order. For example, a
                            ' stored slot-11 value of "12.5" is written back as "12,5" under a
                            ' comma culture.
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, smjer_nadvisenja), 9)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, udaljenost_od_vertikalne_koordinatne_osi_L), 10)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, udaljenost_od_koord_metode_uzduz), 11)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, udaljenost_od_koord_metode_popreko), 12)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, udaljenost_od_koordinatnog_sustava_reperne_tocke), 13)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, preko_gornji_rub_novog_tla_L), 14)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, elev_gornjeg_ruba_novog_tla_L), 15)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, preko_donji_rub_novog_tla_L), 16)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, elev_donjeg_ruba_novog_tla_L), 17)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, udaljenost_od_vertikalne_koordinatne_osi_D), 18)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, udaljenost_od_koord_metode_uzduz_D), 19)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, udaljenost_od_koord_metode_popreko_D), 20)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, udaljenost_od_koordinatnog_sustava_reperne_tocke_D), 21)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, preko_gornji_rub_novog_tla_D), 22)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, elev_gornjeg_ruba_novog_tla_D), 23)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, preko_donji_rub_novog_tla_D), 24)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, elev_donjeg_ruba_novog_tla_D), 25)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, napomena), 26)
                            ' Slot 27 is carried over. Slots 29 and 30 then take refX and refID
                            ' from the form, replacing the stored values read into T and U.
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, R), 27)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, duljina_zaokruzenje), 28)
                            ' The form's reference value overwrites the old slot-29 value, and the
                            ' reference type overwrites slot 30.
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, refX), 29)
                            args.SetValue(New Teigha.DatabaseServices.TypedValue(1000, refID), 30)

                            'Gets all the typedvalues (arguments) from the args into the resultbuffer as a single object
                            Dim argsBuffer As New Teigha.DatabaseServices.ResultBuffer(args)

                            'set the XData to the New One
                            objLn.XData = argsBuffer

                            ' The id itself is registered as an application name so that an XData
                            ' group can be attached under it. A second line sharing the same id
                            ' finds it already registered and adds nothing.
                            Dim regAppTable1 As Teigha.DatabaseServices.RegAppTable = acTransV.GetObject(acDocDb.RegAppTableId, Teigha.DatabaseServices.OpenMode.ForRead)

                            If Not regAppTable1.Has(customerID) Then

                                regAppTable1.UpgradeOpen()
                                Dim regAppTableRecord1 As New Teigha.DatabaseServices.RegAppTableRecord
                                regAppTableRecord1.Name = customerID
                                regAppTable1.Add(regAppTableRecord1)
                                acTransV.AddNewlyCreatedDBObject(regAppTableRecord1, True)

                            End If

                            ' args1(1) has two entries: the 1001 name entry and one 1000 string.
                            Dim args1(1) As Teigha.DatabaseServices.TypedValue
                            'define the different arguments from the ActiveX / LSP command
                            args1.SetValue(New Teigha.DatabaseServices.TypedValue(1001, customerID), 0)
                            ' This one-value group holds nothing but the id. The full field list
                            ' stays under ElneVo.
                            args1.SetValue(New Teigha.DatabaseServices.TypedValue(1000, customerID), 1)

                            'Gets all the typedvalues (arguments) from the args into the resultbuffer as a single object
                            Dim argsBuffer1 As New Teigha.DatabaseServices.ResultBuffer(args1)

                            'set the XData to the New One

                            objLn.XData = argsBuffer1

                            ' Called once per rewritten pipe, after both groups are set on the
                            ' line. It receives the id, the line's layer and the new profile,
                            ' reference type and reference value from this form.
                            crtanje_uzduznog_module.PROMJENA_DIMENZIJE_CIJEVI_U_UZDUZNOM_PRESJEKU(customerID, objLn.Layer, profil, refID, refX)

                        End If


                    End If

                Next

            End If


            ' The Commit makes the rewritten groups and any new application names permanent before
            ' the second pass searches the drawing.
            acTransV.Commit()
            acTransV.Dispose()

        End Using

        Dim acTransV1 As Teigha.DatabaseServices.Transaction
        ' A separate transaction is used so the label search sees the committed pipe data.
        acTransV1 = acDocDb.TransactionManager.StartTransaction

        ' Start a transaction

        Using acTransV1

            ' Open the Block table for read
            Dim acBlkTbl As Teigha.DatabaseServices.BlockTable
            acBlkTbl = acTransV1.GetObject(acDocDb.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead)

            ' The ElneVo name is registered again here in case the first pass selected nothing
            ' and never created it.
            Dim regAppTable As Teigha.DatabaseServices.RegAppTable = acTransV1.GetObject(acDocDb.RegAppTableId, Teigha.DatabaseServices.OpenMode.ForRead)

            ' Add new application name if necessary

            If Not regAppTable.Has("ESScad") Then

                ' Same pattern as in the first pass: the table is upgraded to write only when the
                ' name is missing, and the new record is tied to this transaction.
                regAppTable.UpgradeOpen()
                Dim regAppTableRecord As New Teigha.DatabaseServices.RegAppTableRecord
                regAppTableRecord.Name = "ESScad"
                regAppTable.Add(regAppTableRecord)
                acTransV1.AddNewlyCreatedDBObject(regAppTableRecord, True)

            End If

            Dim id_odabranih As New Teigha.DatabaseServices.ObjectIdCollection
            'define an array of type typedvalue
            Dim args_menu(5) As Teigha.DatabaseServices.TypedValue
            'define the different arguments from the ActiveX / LSP command
            args_menu.SetValue(New Teigha.DatabaseServices.TypedValue(CInt(-4), "<or"), 0)
            ' The "<or" and "or>" markers around these two entries make the filter accept either
            ' entity type. The name group and the layer entries that follow must all match as
            ' well.
            args_menu.SetValue(New Teigha.DatabaseServices.TypedValue(0, "Line,"), 1)
            args_menu.SetValue(New Teigha.DatabaseServices.TypedValue(0, "Text,"), 2)
            args_menu.SetValue(New Teigha.DatabaseServices.TypedValue(CInt(-4), "or>"), 3)
            ' Only entities that carry the application's group pass. The layer entry then limits
            ' the search to the pipe-text layer, named from Module1.LEJER_GL_OBJEKTA plus
            ' "_T_CIJEVI".
            args_menu.SetValue(New Teigha.DatabaseServices.TypedValue(1001, "ESScad"), 4)
            ' The layer name is built at run time, so a different value of
            ' Module1.LEJER_GL_OBJEKTA searches a different layer.
            args_menu.SetValue(New Teigha.DatabaseServices.TypedValue(8, Module1.LEJER_GL_OBJEKTA & "_T_CIJEVI"), 5)
            'define the selection with filter
            Dim selres As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(args_menu)
            'define the editor
            Dim acDocEd As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll scans the whole drawing with the filter and does not prompt the user, so
            ' labels are found even when they were not picked.
            Dim selRes1 As Bricscad.EditorInput.PromptSelectionResult = acDocEd.SelectAll(selres)
            ' If nothing on the layer matches, the loop is skipped and the empty transaction is
            ' committed.
            If selRes1.Status = Bricscad.EditorInput.PromptStatus.OK Then
                Dim selSet As Bricscad.EditorInput.SelectionSet = selRes1.Value
                id_odabranih = New Teigha.DatabaseServices.ObjectIdCollection(selSet.GetObjectIds())

                For Each obj In id_odabranih

                    ' Here the counter is declared inside the loop, so every entity's slot
                    ' numbering starts at 0.
                    Dim brojac_xdata As Integer = 0

                    Dim objLn As Teigha.DatabaseServices.Entity
                    ' Opened for write because a matching label's text may be changed. Entities
                    ' that match nothing are opened too and left unchanged.
                    objLn = acTransV1.GetObject(obj, Teigha.DatabaseServices.OpenMode.ForWrite)

                    ' Get the XData for the application "ESScad"

                    Dim resBuf As Teigha.DatabaseServices.ResultBuffer = objLn.GetXDataForApplication("ESScad")

                    ' As in the first pass, an entity without the group ends the handler and
                    ' aborts this transaction. First-pass changes stay, because they were already
                    ' committed.
                    If resBuf Is Nothing Then

                        ' Exit if no XData was read
                        regAppTable.Dispose()
                        acTransV1.Dispose()
                        Exit Sub

                    End If

                    ' Same slot layout as the first pass. For labels, only slot 1 (the pipe id),
                    ' slot 2 (the kind) and slot 3 (the label role) are used below.
                    For Each tval As TypedValue In resBuf

                        If brojac_xdata = 1 Then
                            id = tval.Value.ToString
                        End If
                        If brojac_xdata = 2 Then
                            A = tval.Value.ToString
                        End If
                        If brojac_xdata = 3 Then
                            udaljenost_od_vertikalne_koordinatne_osi = tval.Value.ToString
                        End If
                        If brojac_xdata = 4 Then
                            prosli_podatak_A = tval.Value.ToString
                        End If
                        If brojac_xdata = 5 Then
                            prosli_podatak_B = tval.Value.ToString
                        End If
                        If brojac_xdata = 6 Then
                            prosli_podatak_C = tval.Value.ToString
                        End If
                        If brojac_xdata = 7 Then
                            prosli_podatak_D = tval.Value.ToString
                        End If
                        If brojac_xdata = 8 Then
                            prosli_podatak_E = tval.Value.ToString
                        End If
                        If brojac_xdata = 9 Then
                            prosli_podatak_F = tval.Value.ToString
                        End If
                        If brojac_xdata = 10 Then
                            a_global1 = tval.Value.ToString
                        End If
                        If brojac_xdata = 11 Then
                            B = tval.Value.ToString
                        End If
                        If brojac_xdata = 12 Then
                            C = tval.Value.ToString
                        End If
                        If brojac_xdata = 13 Then
                            D = tval.Value.ToString
                        End If
                        If brojac_xdata = 14 Then
                            E1 = tval.Value.ToString
                        End If
                        If brojac_xdata = 15 Then
                            F = tval.Value.ToString
                        End If
                        If brojac_xdata = 16 Then
                            G = tval.Value.ToString
                        End If
                        If brojac_xdata = 17 Then
                            H = tval.Value.ToString
                        End If
                        If brojac_xdata = 18 Then
                            I = tval.Value.ToString
                        End If
                        If brojac_xdata = 19 Then
                            J = tval.Value.ToString
                        End If
                        If brojac_xdata = 20 Then
                            K = tval.Value.ToString
                        End If
                        If brojac_xdata = 21 Then
                            L = tval.Value.ToString
                        End If
                        If brojac_xdata = 22 Then
                            M = tval.Value.ToString
                        End If
                        If brojac_xdata = 23 Then
                            N = tval.Value.ToString
                        End If
                        If brojac_xdata = 24 Then
                            O = tval.Value.ToString
                        End If
                        If brojac_xdata = 25 Then
                            P = tval.Value.ToString
                        End If
                        If brojac_xdata = 26 Then
                            Q = tval.Value.ToString
                        End If
                        If brojac_xdata = 27 Then
                            R = tval.Value.ToString
                        End If
                        If brojac_xdata = 28 Then
                            S = tval.Value.ToString
                        End If
                        If brojac_xdata = 29 Then
                            T = tval.Value.ToString
                        End If
                        If brojac_xdata = 30 Then
                            U = tval.Value.ToString
                        End If
                        brojac_xdata = brojac_xdata + 1

                    Next tval


                    ' The separator conversion is repeated here, but only the slots 1 to 3
                    ' compared below matter for labels.
                    Dim dec_sep = 0.6

                    Dim result_dec_sep = Mid(dec_sep.ToString, 2, 1)

                    ' The literal kind "TEKST CIJEVI" and the roles "DN" and "PAD" contain no dot
                    ' or comma, so the conversion leaves these comparisons as they were.
                    If result_dec_sep = "." Then

                        A = A.Replace(",", ".")
                        udaljenost_od_vertikalne_koordinatne_osi = udaljenost_od_vertikalne_koordinatne_osi.Replace(",", ".")
                        prosli_podatak_A = prosli_podatak_A.Replace(",", ".")
                        prosli_podatak_B = prosli_podatak_B.Replace(",", ".")
                        prosli_podatak_C = prosli_podatak_C.Replace(",", ".")
                        prosli_podatak_D = prosli_podatak_D.Replace(",", ".")
                        prosli_podatak_E = prosli_podatak_E.Replace(",", ".")
                        prosli_podatak_F = prosli_podatak_F.Replace(",", ".")
                        a_global1 = a_global1.Replace(",", ".")
                        B = B.Replace(",", ".")
                        C = C.Replace(",", ".")
                        D = D.Replace(",", ".")
                        E1 = E1.Replace(",", ".")
                        F = F.Replace(",", ".")
                        G = G.Replace(",", ".")
                        H = H.Replace(",", ".")
                        I = I.Replace(",", ".")
                        J = J.Replace(",", ".")
                        K = K.Replace(",", ".")
                        L = L.Replace(",", ".")
                        M = M.Replace(",", ".")
                        N = N.Replace(",", ".")
                        O = O.Replace(",", ".")
                        P = P.Replace(",", ".")
                        Q = Q.Replace(",", ".")
                        R = R.Replace(",", ".")
                        S = S.Replace(",", ".")
                        T = T.Replace(",", ".")
                        U = U.Replace(",", ".")

                    End If

                    If result_dec_sep = "," Then

                        A = A.Replace(".", ",")
                        udaljenost_od_vertikalne_koordinatne_osi = udaljenost_od_vertikalne_koordinatne_osi.Replace(".", ",")
                        prosli_podatak_A = prosli_podatak_A.Replace(".", ",")
                        prosli_podatak_B = prosli_podatak_B.Replace(".", ",")
                        prosli_podatak_C = prosli_podatak_C.Replace(".", ",")
                        prosli_podatak_D = prosli_podatak_D.Replace(".", ",")
                        prosli_podatak_E = prosli_podatak_E.Replace(".", ",")
                        prosli_podatak_F = prosli_podatak_F.Replace(".", ",")
                        a_global1 = a_global1.Replace(".", ",")
                        B = B.Replace(".", ",")
                        C = C.Replace(".", ",")
                        D = D.Replace(".", ",")
                        E1 = E1.Replace(".", ",")
                        F = F.Replace(".", ",")
                        G = G.Replace(".", ",")
                        H = H.Replace(".", ",")
                        I = I.Replace(".", ",")
                        J = J.Replace(".", ",")
                        K = K.Replace(".", ",")
                        L = L.Replace(".", ",")
                        M = M.Replace(".", ",")
                        N = N.Replace(".", ",")
                        O = O.Replace(".", ",")
                        P = P.Replace(".", ",")
                        Q = Q.Replace(".", ",")
                        R = R.Replace(".", ",")
                        S = S.Replace(".", ",")
                        T = T.Replace(".", ",")
                        U = U.Replace(".", ",")

                    End If


                    ' Only label entities take part. Lines on the layer that match the filter fall
                    ' through without change.
                    If A = "TEKST CIJEVI" Then

                        ' The label's id from slot 1 is compared with every id recorded in the
                        ' first pass. If an id was recorded twice, the label is rewritten twice
                        ' with the same text.
                        For Each kotirana_cijev As String In lista_kotiranih_cijevi

                            ' The comparison is exact and case-sensitive on the stored text.
                            If id = kotirana_cijev Then

                                ' Slot 3 marks the label role. "DN" labels show diameter, material
                                ' and stiffness, and "PAD" labels show slope.
                                If udaljenost_od_vertikalne_koordinatne_osi = "DN" Then

                                    ' The filter admits lines as well as texts, so only text
                                    ' entities have their string changed.
                                    If TypeOf objLn Is Teigha.DatabaseServices.DBText Then

                                        Dim acText As Teigha.DatabaseServices.DBText = objLn

                                        ' This default is replaced in every branch below.
                                        ' CheckBox2 decides whether the material is shown and
                                        ' CheckBox3 whether the SN figure is added.
                                        acText.TextString = "DN" & ComboBox3.Text

                                        ' With no material shown, the label is "DN" plus the
                                        ' diameter, and " SN" plus the value when CheckBox3 is
                                        ' ticked. For example, "300" with 8 gives "DN300 SN8".
                                        If CheckBox2.Checked = False Then

                                            If CheckBox3.Checked = True Then
                                                acText.TextString = "DN" & ComboBox3.Text & " SN" & NumericUpDown1.Value.ToString
                                            Else
                                                acText.TextString = "DN" & ComboBox3.Text
                                            End If

                                        Else

                                            ' With material shown but no SN, a material ending in
                                            ' "KOR" is shortened before " DN" and the diameter are
                                            ' appended.
                                            If CheckBox3.Checked = False Then

                                                ' Strings.Right returns the whole text when it is
                                                ' shorter than 3 characters, so "KO" does not match
                                                ' and is used as is.
                                                If Strings.Right(ComboBox2.Text, 3) = "KOR" Then

                                                    ' Dropping 4 characters removes the space and the
                                                    ' suffix. For example, "PVC KOR" (7 chars) keeps 3
                                                    ' and gives "PVC DN300". Max(0, ...) keeps the
                                                    ' length from going negative for "KOR" alone, which
                                                    ' gives an empty prefix.
                                                    acText.TextString = Strings.Left(ComboBox2.Text, System.Math.Max(0, ComboBox2.Text.Length - 4)) & " DN" & ComboBox3.Text

                                                Else

                                                    acText.TextString = ComboBox2.Text & " DN" & ComboBox3.Text

                                                End If

                                            Else

                                                ' With material and SN both shown, the diameter is
                                                ' tagged "DN/ID" or "DN/OD". For example, "PVC KOR",
                                                ' "300", 8 and RadioButton4 give "PVC DN/ID 300
                                                ' SN8".
                                                If Strings.Right(ComboBox2.Text, 3) = "KOR" Then

                                                    ' The label reads RadioButton4 directly instead of
                                                    ' refID. Any state other than RadioButton4 checked
                                                    ' prints "DN/OD".
                                                    If RadioButton4.Checked = True Then

                                                        acText.TextString = Strings.Left(ComboBox2.Text, System.Math.Max(0, ComboBox2.Text.Length - 4)) & " DN/ID " & ComboBox3.Text & " SN" & NumericUpDown1.Value.ToString

                                                    Else

                                                        acText.TextString = Strings.Left(ComboBox2.Text, System.Math.Max(0, ComboBox2.Text.Length - 4)) & " DN/OD " & ComboBox3.Text & " SN" & NumericUpDown1.Value.ToString

                                                    End If

                                                Else

                                                    ' Without the "KOR" suffix, the material is used in
                                                    ' full, for example "PE DN/OD 300 SN8".
                                                    If RadioButton4.Checked = True Then

                                                        acText.TextString = ComboBox2.Text & " DN/ID " & ComboBox3.Text & " SN" & NumericUpDown1.Value.ToString

                                                    Else

                                                        acText.TextString = ComboBox2.Text & " DN/OD " & ComboBox3.Text & " SN" & NumericUpDown1.Value.ToString

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                                ' Slope labels take NumericUpDown2 in the current culture. For
                                ' example, 1.5 becomes "1.5%" or "1,5%".
                                If udaljenost_od_vertikalne_koordinatne_osi = "PAD" Then

                                    If TypeOf objLn Is Teigha.DatabaseServices.DBText Then

                                        Dim acText As Teigha.DatabaseServices.DBText = objLn

                                        ' The label text comes straight from the control, so it
                                        ' matches the slot-8 value written to the pipe in the
                                        ' first pass.
                                        acText.TextString = NumericUpDown2.Value.ToString & "%"

                                    End If

                                End If


                            End If

                        Next

                    End If

                Next

            End If

            ' The Commit makes the label changes permanent. Once both passes commit, the pipes and
            ' their labels carry the same form values.
            acTransV1.Commit()
            acTransV1.Dispose()

        End Using

    End Sub

End Class
