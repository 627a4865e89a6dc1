Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports System.Management
Partial Module Module1

    ''' <summary>
    ''' For each selected LINE carrying ElneVo data with field 2 "CIJEV", this erases that pipe's
    ''' existing labels on "&lt;pipe layer&gt;_T_CIJEVI". When CheckBox3 is ticked it then adds a
    ''' length text, a diameter text, a slope text and a one-barb arrow on that layer, each tagged
    ''' with the pipe identifier. Every field starts as "0", so a field missing from the first
    ''' buffer read reads as "0".
    ''' </summary>
    Sub tekst_vise_cijevi()
        ' These thirty variables receive the pipe line's ESScad fields in buffer order:
        ' m_Xdata_Pipe takes index 1, m_PipeX index 2, and so on down to m_Separator at index 30.
        ' The If chain in the reading loop below fixes that mapping. They are declared at sub
        ' level rather than inside the selection loop. Their values therefore carry over from one
        ' selected line to the next, which is how a short buffer inherits the previous line's
        ' values.
        Dim m_Xdata_Pipe As String
        Dim m_PipeX As String
        Dim m_PipeC As String
        Dim m_PipeG As String
        Dim m_PipeH As String
        Dim m_PipeI As String
        Dim m_PipeJ As String
        Dim m_PipeK_P As String
        Dim m_Pipe_Diameter As String
        Dim m_PipeK_T As String
        Dim m_PipeK_V As String
        Dim m_PipeK_R As String
        Dim m_PipeK_RA As String
        Dim m_PipeK_KR As String
        Dim m_PipeK_TK As String
        Dim m_PipeK_PK As String
        Dim m_PipeK_VK As String
        Dim m_PipeK_RK As String
        Dim m_PipeGas As String
        Dim m_PipeGasT As String
        Dim m_PipeGasZ As String
        Dim m_PipeGasVU As String
        Dim m_PipeGasVUT As String
        Dim m_PipeD As String
        Dim m_PipeE As String
        Dim m_PipeF As String
        Dim m_Xdata_Pipe_Diameter As String
        Dim m_Xdata_rise As String
        Dim m_Xdata_slope As String
        Dim m_Separator As String

        ' These thirty variables receive the fields of each existing label found on the label
        ' layer, from m_PipeX_Variable at index 1 to m_VisinaReza at index 30. They are declared
        ' once for the whole run and are never cleared between labels or between pipes. A label
        ' whose buffer has fewer than 31 entries therefore keeps the later values of whichever
        ' label was read before it. Of these variables, only m_PipeX_Variable (through
        ' m_Label_Pipe) and m_Xdata_Pipe_Variable decide whether a label is erased.
        Dim m_PipeX_Variable As String = "0"
        Dim m_Xdata_Pipe_Variable As String = "0"
        Dim m_Xdata_Pipe_TekstPosition As String = "0"
        Dim m_Xdata_Pipe_TekstLinija As String = "0"
        Dim m_Xdata_Pipe_TekstAngle As String = "0"
        Dim m_Xdata_Pipe_TekstLayer As String = "0"
        Dim m_Diameter_Variable As String = "0"
        Dim m_Wall_Thickness As String = "0"
        Dim m_Casing As String = "0"
        Dim m_PipeA As String
        Dim m_PipeB As String
        Dim m_PipeL As String
        Dim m_Mapa_Sirina As String
        Dim m_Mapa_Visina As String
        Dim m_PrefiksOznakaCijevi As String
        Dim m_nazivsloja As String
        Dim m_FM1 As String
        Dim m_FM2 As String
        Dim m_Kota_Gornje_Kote As String
        Dim m_Kota_Donje_Kote As String
        Dim m_Kota_prelaz_sloja As String
        Dim m_Naziv_Objekta As String
        Dim m_Promjena_Visine As String
        Dim m_Kota_Terena As String
        Dim m_Dubina_Od_Terena As String
        Dim m_BlockName As String
        Dim m_ObjectID_Text As String
        Dim m_Currently_Attached_Text As String
        Dim m_Deriver As String
        Dim m_VisinaReza As String

        ' The label-side fields declared without an initializer start as "0" here. Apart from the
        ' label reading loop, this is the only place they are assigned. After the first label has
        ' been read, these values come from some earlier label, not from this reset.
        m_PipeA = "0"
        m_PipeB = "0"
        m_PipeL = "0"
        m_Mapa_Sirina = "0"
        m_Mapa_Visina = "0"
        m_PrefiksOznakaCijevi = "0"
        m_nazivsloja = "0"
        m_FM1 = "0"
        m_FM2 = "0"
        m_Kota_Gornje_Kote = "0"
        m_Kota_Donje_Kote = "0"
        m_Kota_prelaz_sloja = "0"
        m_Naziv_Objekta = "0"
        m_Promjena_Visine = "0"
        m_Kota_Terena = "0"
        m_Dubina_Od_Terena = "0"
        m_BlockName = "0"
        m_ObjectID_Text = "0"
        m_Currently_Attached_Text = "0"
        m_Deriver = "0"
        m_VisinaReza = "0"

        ' The pipe-side fields start as "0" here and nowhere else. A selected LIN1 or LIN2 label
        ' line also carries ESScad data, so the same reading loop reads it. Its 31 entries set
        ' field 1 to its pipe identifier, field 2 to "TEKST CIJEVI", field 3 to its role tag, and
        ' fields 4 to 30 to "#". It then fails the "CIJEV" test and is passed over. Those "#"
        ' values stay in place for the next line if that line's buffer is shorter.
        m_Xdata_Pipe = "0"
        m_PipeX = "0"
        m_PipeC = "0"
        m_PipeG = "0"
        m_PipeH = "0"
        m_PipeI = "0"
        m_PipeJ = "0"
        m_PipeK_P = "0"
        m_Pipe_Diameter = "0"

        m_PipeK_T = "0"
        m_PipeK_V = "0"
        m_PipeK_R = "0"
        m_PipeK_RA = "0"
        m_PipeK_KR = "0"
        m_PipeK_TK = "0"
        m_PipeK_PK = "0"
        m_PipeK_VK = "0"
        m_PipeK_RK = "0"
        m_PipeGas = "0"
        m_PipeGasT = "0"
        m_PipeGasZ = "0"
        m_PipeGasVU = "0"
        m_PipeGasVUT = "0"
        m_PipeD = "0"
        m_PipeE = "0"
        m_PipeF = "0"
        m_Xdata_Pipe_Diameter = "0"
        m_Xdata_rise = "0"
        m_Xdata_slope = "0"
        m_Separator = "0"

        ' All reads, erasures and new entities below go through the database of the document that
        ' is active when the command starts. The editors used for both selections are also taken
        ' from that document.
        Dim m_Document As Document = Application.DocumentManager.MdiActiveDocument
        ' m_Database serves the table look-ups and is also passed to SetDatabaseDefaults for every
        ' new text and line.
        Dim m_Database As Database = m_Document.Database

        ' One transaction covers every selected line. Erasures and new labels are committed
        ' together at the end, or discarded together if the sub leaves early.
        Dim Trans As Transaction = m_Database.TransactionManager.StartTransaction

        ' cijevi tekst pravi

        Using Trans
            ' This collection starts empty. When the prompt returns OK it is replaced by one built
            ' from the selection set, so the loop below never walks this first instance.
            Dim m_ObjectIdCollection As New ObjectIdCollection

            ' The entries of a selection filter are combined with AND unless operator entries
            ' group them, so both conditions here must hold for an entity to be picked.
            Dim sf_Filter(1) As TypedValue
            ' The user selection accepts only LINE entities that carry XData under ElneVo.
            sf_Filter(0) = New TypedValue(DxfCode.Start, "Line,")
            ' Code 1001 (ExtendedDataRegAppName) matches entities that hold an XData section under
            ' the given application name. A LINE without an "ESScad" section cannot be picked at
            ' all.
            sf_Filter(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")

            Dim sf_Filter2 As New SelectionFilter(sf_Filter)
            Dim ed_Editor As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' GetSelection lets the user pick entities interactively. Entities that fail the
            ' filter are left out of the set without an error.
            Dim prPipeMtext As PromptSelectionResult = ed_Editor.GetSelection(sf_Filter2)

            ' A cancelled or empty selection goes straight to Commit with nothing changed.
            If prPipeMtext.Status = PromptStatus.OK Then

                Dim ss As SelectionSet = prPipeMtext.Value
                ' The ids are copied from the selection set into a collection, and the loop walks
                ' them in the order the set returns them.
                m_ObjectIdCollection = New ObjectIdCollection(ss.GetObjectIds)

                For Each m_objid As ObjectId In m_ObjectIdCollection
                    ' A pipe's label lines, selected too, are gone once that pipe was relabelled.
                    If m_objid.IsErased Then Continue For

                    ' The pipe line is opened for write but is not changed anywhere in this sub.
                    ' Only its XData is read, and its end points and layer are used. The open
                    ' lasts until the transaction ends.
                    Dim dbobjsel As Teigha.DatabaseServices.Entity = CType(Trans.GetObject(m_objid, OpenMode.ForWrite), Teigha.DatabaseServices.Entity)

                    ' The registered application table is fetched read-only on every pass.
                    ' UpgradeOpen below switches it to write only in the pass where "ESScad" is
                    ' missing.
                    Dim acRegTable As RegAppTable = CType(Trans.GetObject(m_Database.RegAppTableId, OpenMode.ForRead), RegAppTable)

                    ' Label XData below is written under ElneVo. That name has to be in the
                    ' registered application table first, or the assignment is rejected. Only the
                    ' first pass through this loop can add it.
                    If Not acRegTable.Has("ESScad") Then
                        acRegTable.UpgradeOpen()
                        Dim acRegAppTblRec As New RegAppTableRecord
                        acRegAppTblRec.Name = "ESScad"
                        acRegTable.Add(acRegAppTblRec)
                        Trans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                    End If

                    ' The filter admits only lines, so this test passes for every selected entity.
                    If TypeOf dbobjsel Is Line Then

                        ' The cast gives access to StartPoint, EndPoint and Layer, which later
                        ' drive placement and the label layer name.
                        Dim oLine As Line = CType(dbobjsel, Line)

                        'read the xdata
                        Dim i As Integer = 0

                        ' If a selected line has no ElneVo data, the whole command ends without
                        ' Commit. Labels already erased or added for earlier lines in this run are
                        ' discarded as well.
                        Dim xdata As ResultBuffer = dbobjsel.GetXDataForApplication("ESScad")
                        ' GetXDataForApplication returns Nothing when the entity holds no section
                        ' under that name.
                        If xdata Is Nothing Then
                            acRegTable.Dispose()
                            Trans.Dispose()
                            Exit Sub
                        End If

                        ' Entry 0 of the buffer is the application name, so data fields start at
                        ' index 1. Entries past index 30 are ignored. These variables are not
                        ' reset between selected lines, so a shorter buffer leaves the later
                        ' fields with the values from the previously processed line, or "0" for
                        ' the first line.
                        For Each tmpValue As TypedValue In xdata

                            ' Value is an Object, and ToString gives its text in the current
                            ' culture. A field stored as a real number 2.5 therefore already reads
                            ' as "2,5" under a comma culture before the separator swap below sees
                            ' it. A field stored as text is taken exactly as written.
                            If i = 1 Then
                                ' Field 1 is the pipe identifier. It is matched against existing
                                ' labels, written into every new label and used as a second
                                ' application name. It is not part of the separator swap below.
                                m_Xdata_Pipe = tmpValue.Value.ToString
                            End If
                            If i = 2 Then
                                ' Field 2 is later compared as a whole string after the separator
                                ' swap. "CIJEV" contains neither a dot nor a comma, so the swap
                                ' cannot change it.
                                m_PipeX = tmpValue.Value.ToString
                            End If
                            If i = 3 Then
                                m_PipeC = tmpValue.Value.ToString
                            End If
                            If i = 4 Then
                                ' Field 4 is printed before "DN" when CheckBox4 is ticked.
                                m_PipeG = tmpValue.Value.ToString
                            End If
                            If i = 5 Then
                                ' Field 5 is printed after "DN".
                                m_PipeH = tmpValue.Value.ToString
                            End If
                            If i = 6 Then
                                ' Field 6 is printed after "SN" when CheckBox5 is ticked.
                                m_PipeI = tmpValue.Value.ToString
                            End If
                            If i = 7 Then
                                m_PipeJ = tmpValue.Value.ToString
                            End If
                            If i = 8 Then
                                ' Field 8 is printed with "%" as the slope text.
                                m_PipeK_P = tmpValue.Value.ToString
                            End If
                            If i = 9 Then
                                ' Field 9 selects the size factor further down.
                                m_Pipe_Diameter = tmpValue.Value.ToString
                            End If
                            If i = 10 Then
                                m_PipeK_T = tmpValue.Value.ToString
                            End If
                            If i = 11 Then
                                m_PipeK_V = tmpValue.Value.ToString
                            End If
                            If i = 12 Then
                                m_PipeK_R = tmpValue.Value.ToString
                            End If
                            If i = 13 Then
                                m_PipeK_RA = tmpValue.Value.ToString
                            End If
                            If i = 14 Then
                                m_PipeK_KR = tmpValue.Value.ToString
                            End If
                            If i = 15 Then
                                m_PipeK_TK = tmpValue.Value.ToString
                            End If
                            If i = 16 Then
                                m_PipeK_PK = tmpValue.Value.ToString
                            End If
                            If i = 17 Then
                                m_PipeK_VK = tmpValue.Value.ToString
                            End If
                            If i = 18 Then
                                m_PipeK_RK = tmpValue.Value.ToString
                            End If
                            If i = 19 Then
                                m_PipeGas = tmpValue.Value.ToString
                            End If
                            If i = 20 Then
                                m_PipeGasT = tmpValue.Value.ToString
                            End If
                            If i = 21 Then
                                m_PipeGasZ = tmpValue.Value.ToString
                            End If
                            If i = 22 Then
                                m_PipeGasVU = tmpValue.Value.ToString
                            End If
                            If i = 23 Then
                                m_PipeGasVUT = tmpValue.Value.ToString
                            End If
                            If i = 24 Then
                                m_PipeD = tmpValue.Value.ToString
                            End If
                            If i = 25 Then
                                m_PipeE = tmpValue.Value.ToString
                            End If
                            If i = 26 Then
                                m_PipeF = tmpValue.Value.ToString
                            End If
                            If i = 27 Then
                                m_Xdata_Pipe_Diameter = tmpValue.Value.ToString
                            End If
                            If i = 28 Then
                                m_Xdata_rise = tmpValue.Value.ToString
                            End If
                            If i = 29 Then
                                m_Xdata_slope = tmpValue.Value.ToString
                            End If
                            If i = 30 Then
                                ' Field 30 is tested for "ID" or "OD" when both CheckBox4 and
                                ' CheckBox5 are ticked.
                                m_Separator = tmpValue.Value.ToString
                            End If

                            ' i advances once per buffer entry of any type, so field numbers are
                            ' positions, not names. One extra entry early in the buffer shifts
                            ' every later field by one. Entries past index 30 only raise i and are
                            ' otherwise ignored.
                            i = i + 1

                        Next

                        ' ToString is called with no format provider, so the probe follows the
                        ' culture of the running thread. In dot and comma cultures its text is
                        ' three characters long with the separator in second place.
                        Dim m_Separator_Number As Double = 0.6

                        ' The current culture's decimal separator is found by formatting 0.6 and
                        ' taking its second character: "0.6" gives "." and "0,6" gives ",". Every
                        ' field read above is then rewritten to use that separator, so a stored
                        ' "2.5" becomes "2,5" under a comma culture and "2,5" becomes "2.5" under
                        ' a dot culture. Only one of this block and the next ever runs. Any dot or
                        ' comma inside a plain text field is swapped the same way.
                        If Mid(m_Separator_Number.ToString(), 2, 1) = "." Then
                            ' When the probe shows neither "." nor "," as its second character,
                            ' neither this block nor the next runs, and every field is used
                            ' exactly as read. Replace swaps every comma in a field, not only a
                            ' decimal one: "1,000.5" becomes "1.000.5" here.
                            m_PipeX = m_PipeX.Replace(",", ".")
                            m_PipeC = m_PipeC.Replace(",", ".")
                            m_PipeG = m_PipeG.Replace(",", ".")
                            m_PipeH = m_PipeH.Replace(",", ".")
                            m_PipeI = m_PipeI.Replace(",", ".")
                            m_PipeJ = m_PipeJ.Replace(",", ".")
                            m_PipeK_P = m_PipeK_P.Replace(",", ".")
                            m_Pipe_Diameter = m_Pipe_Diameter.Replace(",", ".")
                            m_PipeK_T = m_PipeK_T.Replace(",", ".")
                            m_PipeK_V = m_PipeK_V.Replace(",", ".")
                            m_PipeK_R = m_PipeK_R.Replace(",", ".")
                            m_PipeK_RA = m_PipeK_RA.Replace(",", ".")
                            m_PipeK_KR = m_PipeK_KR.Replace(",", ".")
                            m_PipeK_TK = m_PipeK_TK.Replace(",", ".")
                            m_PipeK_PK = m_PipeK_PK.Replace(",", ".")
                            m_PipeK_VK = m_PipeK_VK.Replace(",", ".")
                            m_PipeK_RK = m_PipeK_RK.Replace(",", ".")
                            m_PipeGas = m_PipeGas.Replace(",", ".")
                            m_PipeGasT = m_PipeGasT.Replace(",", ".")
                            m_PipeGasZ = m_PipeGasZ.Replace(",", ".")
                            m_PipeGasVU = m_PipeGasVU.Replace(",", ".")
                            m_PipeGasVUT = m_PipeGasVUT.Replace(",", ".")
                            m_PipeD = m_PipeD.Replace(",", ".")
                            m_PipeE = m_PipeE.Replace(",", ".")
                            m_PipeF = m_PipeF.Replace(",", ".")
                            m_Xdata_Pipe_Diameter = m_Xdata_Pipe_Diameter.Replace(",", ".")
                            m_Xdata_rise = m_Xdata_rise.Replace(",", ".")
                            m_Xdata_slope = m_Xdata_slope.Replace(",", ".")
                            m_Separator = m_Separator.Replace(",", ".")
                        End If
                        ' This is the comma-culture counterpart of the block above and runs only
                        ' when the culture formats 0.6 as "0,6".
                        If Mid(m_Separator_Number.ToString(), 2, 1) = "," Then
                            ' Under a comma culture the mapping is reversed. A stored "0.5"
                            ' becomes "0,5", so the slope text printed later shows "0,5%". A
                            ' stored "0,5" is left as it is.
                            m_PipeX = m_PipeX.Replace(".", ",")
                            m_PipeC = m_PipeC.Replace(".", ",")
                            m_PipeG = m_PipeG.Replace(".", ",")
                            m_PipeH = m_PipeH.Replace(".", ",")
                            m_PipeI = m_PipeI.Replace(".", ",")
                            m_PipeJ = m_PipeJ.Replace(".", ",")
                            m_PipeK_P = m_PipeK_P.Replace(".", ",")
                            m_Pipe_Diameter = m_Pipe_Diameter.Replace(".", ",")
                            m_PipeK_T = m_PipeK_T.Replace(".", ",")
                            m_PipeK_V = m_PipeK_V.Replace(".", ",")
                            m_PipeK_R = m_PipeK_R.Replace(".", ",")
                            m_PipeK_RA = m_PipeK_RA.Replace(".", ",")
                            m_PipeK_KR = m_PipeK_KR.Replace(".", ",")
                            m_PipeK_TK = m_PipeK_TK.Replace(".", ",")
                            m_PipeK_PK = m_PipeK_PK.Replace(".", ",")
                            m_PipeK_VK = m_PipeK_VK.Replace(".", ",")
                            m_PipeK_RK = m_PipeK_RK.Replace(".", ",")
                            m_PipeGas = m_PipeGas.Replace(".", ",")
                            m_PipeGasT = m_PipeGasT.Replace(".", ",")
                            m_PipeGasZ = m_PipeGasZ.Replace(".", ",")
                            m_PipeGasVU = m_PipeGasVU.Replace(".", ",")
                            m_PipeGasVUT = m_PipeGasVUT.Replace(".", ",")
                            m_PipeD = m_PipeD.Replace(".", ",")
                            m_PipeE = m_PipeE.Replace(".", ",")
                            m_PipeF = m_PipeF.Replace(".", ",")
                            m_Xdata_Pipe_Diameter = m_Xdata_Pipe_Diameter.Replace(".", ",")
                            m_Xdata_rise = m_Xdata_rise.Replace(".", ",")
                            m_Xdata_slope = m_Xdata_slope.Replace(".", ",")
                            m_Separator = m_Separator.Replace(".", ",")
                        End If

                        ' Only lines whose field 2 is "CIJEV" are labelled. Other ElneVo lines
                        ' in the selection are passed over.
                        If m_PipeX = "CIJEV" Then
                            ' This runs before any entity is searched for or placed on the label
                            ' layer. The layer name is the pipe's layer plus "_T_CIJEVI", so each
                            ' pipe layer has its own label layer.
                            kreiraj_lejer(oLine.Layer & "_T_CIJEVI")
                            ' As with the first collection, this one is replaced by the ids from
                            ' SelectAll when that call returns OK.
                            Dim m_Cijev_ObjectIdCollection As New ObjectIdCollection
                            ' There are six filter entries: the two type tests enclosed between
                            ' "<or" and "or>", then the application name and the layer, which are
                            ' ANDed with the group.
                            Dim sf_Filter1(5) As TypedValue

                            ' The search covers the whole drawing, not the user's selection. It
                            ' matches LINE or TEXT entities, which are the arrow lines and the
                            ' label texts. The two type tests are grouped by the or operators, and
                            ' the XData and layer conditions are combined with them by AND.
                            sf_Filter1(0) = New TypedValue(DxfCode.Operator, "<or")
                            sf_Filter1(1) = New TypedValue(DxfCode.Start, "Line,")
                            sf_Filter1(2) = New TypedValue(DxfCode.Start, "Text,")
                            sf_Filter1(3) = New TypedValue(DxfCode.Operator, "or>")
                            ' A TEXT or LINE on the label layer without an "ESScad" section is not
                            ' found, so it is never erased here, whatever it shows.
                            sf_Filter1(4) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                            ' The layer name is built from the pipe's layer at the time of this
                            ' run. If a pipe has moved to another layer since it was last
                            ' labelled, the search uses the new name, and its older labels on the
                            ' old label layer are not found.
                            sf_Filter1(5) = New TypedValue(DxfCode.LayerName, oLine.Layer & "_T_CIJEVI")

                            Dim sf_Filter12 As New SelectionFilter(sf_Filter1)
                            Dim ed_Editor1 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
                            ' SelectAll searches without prompting. When nothing matches, the
                            ' status is not OK and the erase loop is skipped, but labelling below
                            ' still runs.
                            Dim pr_Cijev_MtextAll As PromptSelectionResult = ed_Editor1.SelectAll(sf_Filter12)

                            If pr_Cijev_MtextAll.Status = PromptStatus.OK Then

                                Dim cijev_ss As SelectionSet = pr_Cijev_MtextAll.Value
                                m_Cijev_ObjectIdCollection = New ObjectIdCollection(cijev_ss.GetObjectIds)

                                ' Erasing a label changes the object, not this id collection, so
                                ' the walk continues over the remaining ids.
                                For Each m_Cijev_objid As ObjectId In m_Cijev_ObjectIdCollection

                                    ' The counter restarts for every label. Entry 0 is the
                                    ' application name, so index 1 is the pipe identifier and
                                    ' index 2 the "TEKST CIJEVI" marker written by this command.
                                    Dim In_0 As Integer = 0
                                    ' m_Label_Pipe is cleared for each label while the other label
                                    ' fields are not. A label's identifier can therefore never be
                                    ' taken from the label read before it.
                                    Dim m_Label_Pipe As String = ""

                                    ' The write open is needed because Erase below works only on
                                    ' an object opened for write. Labels that fail the match are
                                    ' opened for write and left unchanged.
                                    Dim m_dbobjsel As Teigha.DatabaseServices.Entity = CType(Trans.GetObject(m_Cijev_objid, OpenMode.ForWrite), Teigha.DatabaseServices.Entity)

                                    ' GetXDataForApplication returns Nothing when the entity has
                                    ' no "ESScad" section.
                                    Dim m_xdata As ResultBuffer = m_dbobjsel.GetXDataForApplication("ESScad")
                                    ' Ending here also leaves the transaction uncommitted, so
                                    ' nothing done for any line in this run is kept.
                                    If m_xdata Is Nothing Then
                                        Trans.Dispose()
                                        Exit Sub
                                    End If

                                    For Each m_tmpValue As TypedValue In m_xdata

                                        If In_0 = 1 Then
                                            m_PipeX_Variable = m_tmpValue.Value.ToString
                                            ' m_Label_Pipe is copied here, before the separator
                                            ' swap further down changes m_PipeX_Variable, so the
                                            ' comparison uses the identifier as stored. The pipe
                                            ' side m_Xdata_Pipe is not swapped either, so an
                                            ' identifier such as "K1.2" matches itself under any
                                            ' culture.
                                            m_Label_Pipe = m_PipeX_Variable
                                        End If
                                        If In_0 = 2 Then
                                            m_Xdata_Pipe_Variable = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 3 Then
                                            ' For labels written by this sub, index 3 is the role
                                            ' tag. This variable therefore ends up as "PAD",
                                            ' "LIN2", "LIN1", "DN" or "DULJINA", and every
                                            ' variable from m_Xdata_Pipe_TekstLinija through
                                            ' m_VisinaReza becomes "#".
                                            m_Xdata_Pipe_TekstPosition = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 4 Then
                                            m_Xdata_Pipe_TekstLinija = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 5 Then
                                            m_Xdata_Pipe_TekstAngle = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 6 Then
                                            m_Xdata_Pipe_TekstLayer = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 7 Then
                                            m_Diameter_Variable = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 8 Then
                                            m_Wall_Thickness = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 9 Then
                                            m_Casing = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 10 Then
                                            m_PipeA = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 11 Then
                                            m_PipeB = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 12 Then
                                            m_PipeL = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 13 Then
                                            m_Mapa_Sirina = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 14 Then
                                            m_Mapa_Visina = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 15 Then
                                            m_PrefiksOznakaCijevi = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 16 Then
                                            m_nazivsloja = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 17 Then
                                            m_FM1 = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 18 Then
                                            m_FM2 = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 19 Then
                                            m_Kota_Gornje_Kote = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 20 Then
                                            m_Kota_Donje_Kote = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 21 Then
                                            m_Kota_prelaz_sloja = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 22 Then
                                            m_Naziv_Objekta = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 23 Then
                                            m_Promjena_Visine = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 24 Then
                                            m_Kota_Terena = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 25 Then
                                            m_Dubina_Od_Terena = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 26 Then
                                            m_BlockName = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 27 Then
                                            m_ObjectID_Text = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 28 Then
                                            m_Currently_Attached_Text = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 29 Then
                                            m_Deriver = m_tmpValue.Value.ToString
                                        End If
                                        If In_0 = 30 Then
                                            m_VisinaReza = m_tmpValue.Value.ToString
                                        End If

                                        ' As with i above, In_0 counts every entry, so label
                                        ' fields are identified only by their position in the
                                        ' buffer.
                                        In_0 = In_0 + 1
                                    Next

                                    ' This second probe gives the same result as the first one as
                                    ' long as the thread culture does not change in between.
                                    Dim m_Separator_Number_1 As Double = 0.6

                                    ' This applies the same separator swap as for the pipe line to
                                    ' the fields read from each existing label.
                                    If Mid(m_Separator_Number_1.ToString(), 2, 1) = "." Then
                                        ' Since m_Label_Pipe was copied earlier, swapping
                                        ' m_PipeX_Variable here does not affect the erase
                                        ' decision. The marker "TEKST CIJEVI" contains no dot or
                                        ' comma, so the swap leaves it unchanged too.
                                        m_PipeX_Variable = m_PipeX_Variable.Replace(",", ".")
                                        m_Xdata_Pipe_Variable = m_Xdata_Pipe_Variable.Replace(",", ".")
                                        m_Xdata_Pipe_TekstPosition = m_Xdata_Pipe_TekstPosition.Replace(",", ".")
                                        m_Xdata_Pipe_TekstLinija = m_Xdata_Pipe_TekstLinija.Replace(",", ".")
                                        m_Xdata_Pipe_TekstAngle = m_Xdata_Pipe_TekstAngle.Replace(",", ".")
                                        m_Xdata_Pipe_TekstLayer = m_Xdata_Pipe_TekstLayer.Replace(",", ".")
                                        m_Diameter_Variable = m_Diameter_Variable.Replace(",", ".")
                                        m_Wall_Thickness = m_Wall_Thickness.Replace(",", ".")
                                        m_Casing = m_Casing.Replace(",", ".")
                                        m_PipeA = m_PipeA.Replace(",", ".")
                                        m_PipeB = m_PipeB.Replace(",", ".")
                                        m_PipeL = m_PipeL.Replace(",", ".")
                                        m_Mapa_Sirina = m_Mapa_Sirina.Replace(",", ".")
                                        m_Mapa_Visina = m_Mapa_Visina.Replace(",", ".")
                                        m_PrefiksOznakaCijevi = m_PrefiksOznakaCijevi.Replace(",", ".")
                                        m_nazivsloja = m_nazivsloja.Replace(",", ".")
                                        m_FM1 = m_FM1.Replace(",", ".")
                                        m_FM2 = m_FM2.Replace(",", ".")
                                        m_Kota_Gornje_Kote = m_Kota_Gornje_Kote.Replace(",", ".")
                                        m_Kota_Donje_Kote = m_Kota_Donje_Kote.Replace(",", ".")
                                        m_Kota_prelaz_sloja = m_Kota_prelaz_sloja.Replace(",", ".")
                                        m_Naziv_Objekta = m_Naziv_Objekta.Replace(",", ".")
                                        m_Promjena_Visine = m_Promjena_Visine.Replace(",", ".")
                                        m_Kota_Terena = m_Kota_Terena.Replace(",", ".")
                                        m_Dubina_Od_Terena = m_Dubina_Od_Terena.Replace(",", ".")
                                        m_BlockName = m_BlockName.Replace(",", ".")
                                        m_ObjectID_Text = m_ObjectID_Text.Replace(",", ".")
                                        m_Currently_Attached_Text = m_Currently_Attached_Text.Replace(",", ".")
                                        m_Deriver = m_Deriver.Replace(",", ".")
                                        m_VisinaReza = m_VisinaReza.Replace(",", ".")
                                    End If
                                    If Mid(m_Separator_Number_1.ToString(), 2, 1) = "," Then
                                        m_PipeX_Variable = m_PipeX_Variable.Replace(".", ",")
                                        m_Xdata_Pipe_Variable = m_Xdata_Pipe_Variable.Replace(".", ",")
                                        m_Xdata_Pipe_TekstPosition = m_Xdata_Pipe_TekstPosition.Replace(".", ",")
                                        m_Xdata_Pipe_TekstLinija = m_Xdata_Pipe_TekstLinija.Replace(".", ",")
                                        m_Xdata_Pipe_TekstAngle = m_Xdata_Pipe_TekstAngle.Replace(".", ",")
                                        m_Xdata_Pipe_TekstLayer = m_Xdata_Pipe_TekstLayer.Replace(".", ",")
                                        m_Diameter_Variable = m_Diameter_Variable.Replace(".", ",")
                                        m_Wall_Thickness = m_Wall_Thickness.Replace(".", ",")
                                        m_Casing = m_Casing.Replace(".", ",")
                                        m_PipeA = m_PipeA.Replace(".", ",")
                                        m_PipeB = m_PipeB.Replace(".", ",")
                                        m_PipeL = m_PipeL.Replace(".", ",")
                                        m_Mapa_Sirina = m_Mapa_Sirina.Replace(".", ",")
                                        m_Mapa_Visina = m_Mapa_Visina.Replace(".", ",")
                                        m_PrefiksOznakaCijevi = m_PrefiksOznakaCijevi.Replace(".", ",")
                                        m_nazivsloja = m_nazivsloja.Replace(".", ",")
                                        m_FM1 = m_FM1.Replace(".", ",")
                                        m_FM2 = m_FM2.Replace(".", ",")
                                        m_Kota_Gornje_Kote = m_Kota_Gornje_Kote.Replace(".", ",")
                                        m_Kota_Donje_Kote = m_Kota_Donje_Kote.Replace(".", ",")
                                        m_Kota_prelaz_sloja = m_Kota_prelaz_sloja.Replace(".", ",")
                                        m_Naziv_Objekta = m_Naziv_Objekta.Replace(".", ",")
                                        m_Promjena_Visine = m_Promjena_Visine.Replace(".", ",")
                                        m_Kota_Terena = m_Kota_Terena.Replace(".", ",")
                                        m_Dubina_Od_Terena = m_Dubina_Od_Terena.Replace(".", ",")
                                        m_BlockName = m_BlockName.Replace(".", ",")
                                        m_ObjectID_Text = m_ObjectID_Text.Replace(".", ",")
                                        m_Currently_Attached_Text = m_Currently_Attached_Text.Replace(".", ",")
                                        m_Deriver = m_Deriver.Replace(".", ",")
                                        m_VisinaReza = m_VisinaReza.Replace(".", ",")
                                    End If

                                    ' A label is erased only when its field 2 is "TEKST CIJEVI"
                                    ' and its field 1 equals this pipe's field 1. The labels
                                    ' written below store exactly these two values at indexes 1
                                    ' and 2. Running the command again on the same line therefore
                                    ' removes its earlier labels before new ones are added, and
                                    ' labels of other pipes on the same layer are kept. Changing
                                    ' either value in the writer breaks this match.
                                    If m_Xdata_Pipe_Variable = "TEKST CIJEVI" And m_Xdata_Pipe = m_Label_Pipe Then
                                        ' LINE and TEXT labels pass the same test, so the shaft,
                                        ' the barb and the three texts of a matching pipe are all
                                        ' removed in this loop.
                                        m_dbobjsel.Erase()
                                    End If
                                Next
                            End If
                            ' Old labels are erased whether or not CheckBox3 is ticked. With it
                            ' cleared, the command only removes labels.
                            If mypalleteWD.CheckBox3.Checked = True Then

                                ' The block table is only read. Model space is opened for write
                                ' because the new entities are appended to it.
                                Dim bt As BlockTable
                                bt = CType(Trans.GetObject(m_Database.BlockTableId, OpenMode.ForRead), BlockTable)
                                Dim btr As BlockTableRecord
                                ' Every new label goes into model space, whichever space the pipe
                                ' line lies in.
                                btr = CType(Trans.GetObject(bt(BlockTableRecord.ModelSpace),
                                                      OpenMode.ForWrite), BlockTableRecord)

                                ' The factor holds one of two values, 1 or 100, chosen by the test
                                ' below.
                                Dim multiplikator As Int32
                                ' When field 9 is exactly "m" the factor is 1; any other value,
                                ' including the default "0", gives 100. The factor scales every
                                ' text height, offset and arrow size, and it divides the length
                                ' that is shown. For example, a plan length of 250 with factor 100
                                ' prints "L=2.50m", and a length of 2.5 with factor 1 prints the
                                ' same.
                                If m_Pipe_Diameter = "m" Then
                                    multiplikator = 1
                                Else
                                    multiplikator = 100
                                End If

                                ' pravim tekst za duljinu, promjer, sloj i FM
                                Dim m_TX_Pipe As Point3d = oLine.StartPoint
                                Dim m_TY_Pipe As Point3d = oLine.EndPoint
                                ' m_Duljina_Cijevi holds the plan length in drawing units, rounded
                                ' to two decimals. The printed text later divides it by the
                                ' factor.
                                Dim m_Duljina_Cijevi As Double

                                ' Only X and Y are used, so a height difference between the ends
                                ' is ignored. A line from (0,0,0) to (3,4,10) gives 5, not its 3D
                                ' length. The result is rounded to two decimals before it is used
                                ' for placement and for the text.
                                Dim m_dist_1 As Double = ((m_TX_Pipe.X - m_TY_Pipe.X) ^ 2)
                                Dim m_dist_2 As Double = ((m_TX_Pipe.Y - m_TY_Pipe.Y) ^ 2)
                                Dim m_dist As Double = System.Math.Sqrt(m_dist_1 + m_dist_2)
                                ' Math.Round with no mode argument rounds halves to the even
                                ' digit, so a plan length of exactly 0.125 becomes 0.12, not 0.13.
                                ' The rounding error is at most 0.005, so the midpoint placed
                                ' below can be off by up to 0.0025 along the pipe.
                                m_Duljina_Cijevi = System.Math.Round(m_dist, 2)

                                ' The 2D copies drop Z, so the direction used for the branch
                                ' choice and all rotations comes from X and Y alone.
                                Dim TX_Pipe As Point2d = New Point2d(m_TX_Pipe.X, m_TX_Pipe.Y)
                                Dim TY_Pipe As Point2d = New Point2d(m_TY_Pipe.X, m_TY_Pipe.Y)

                                ' Vector2d.Angle is measured anticlockwise from the X axis and
                                ' lies between 0 and 2π. It decides the branch and the text
                                ' rotation below.
                                Dim ugao_strelice_cijev As Double = TX_Pipe.GetVectorTo(TY_Pipe).Angle

                                ' This passes half the rounded plan length along the pipe angle
                                ' from the start point. All texts and the arrow are placed
                                ' relative to this point.
                                Dim m_Pipe_Point As Point3d = PolarPoint(m_TX_Pipe, ugao_strelice_cijev, m_Duljina_Cijevi / 2)

                                ' Here are worked cases for the branch test below, using the angle
                                ' from start to end. A pipe drawn toward +Y has π/2 ≈ 1.5708,
                                ' which is under 1.57227, so it takes the first branch. Toward −X
                                ' it has π ≈ 3.1416 and takes the Else branch. Toward −Y it has
                                ' 3π/2 ≈ 4.71239, just under 4.71314, so it also takes the Else
                                ' branch. Toward +X it has 0 and takes the first branch.
                                Dim m_Offset_Duljina As Point3d

                                ' The 31 entries are reused for each label; every slot is assigned
                                ' again before each buffer is built.
                                Dim numbers(30) As TypedValue

                                ' VB's And binds tighter than Or, so this reads as two angle
                                ' ranges joined by Or. The first range runs from 0 to just past a
                                ' quarter turn. The second runs from just past three quarter turns
                                ' to 6.29, which is beyond any value Angle returns. In these
                                ' ranges the texts use the pipe angle as rotation. Every other
                                ' direction takes the Else branch, where the texts are turned by
                                ' half a turn so they do not read upside down.
                                If ugao_strelice_cijev >= 0 And ugao_strelice_cijev < 1.57227001136936 Or ugao_strelice_cijev >= 4.71313976837912 And ugao_strelice_cijev < 6.29 Then

                                    ' The bottom centre of the length text sits 0.08 × factor ×
                                    ' ESS_V_TEKSTA off the pipe midpoint, toward the pipe angle +
                                    ' 90°. Bottom alignment makes the text stand on that side of
                                    ' the line. With factor 100 the gap is 8 × ESS_V_TEKSTA and
                                    ' the height is 18 × ESS_V_TEKSTA.
                                    m_Offset_Duljina = PolarPoint(m_Pipe_Point, 1.57079633 + ugao_strelice_cijev, ((0.16 * multiplikator) / 2) * ESS_V_TEKSTA)

                                    Dim m_PipeMtext As Teigha.DatabaseServices.DBText = New Teigha.DatabaseServices.DBText()
                                    ' SetDatabaseDefaults applies the database's current entity
                                    ' defaults, such as layer and colour. The layer is replaced
                                    ' below, and the other defaults are kept.
                                    m_PipeMtext.SetDatabaseDefaults(m_Database)

                                    ' With centre and bottom or top justification, the text is
                                    ' placed by AlignmentPoint, so Position is not set here.
                                    m_PipeMtext.HorizontalMode = TextHorizontalMode.TextCenter
                                    m_PipeMtext.VerticalMode = TextVerticalMode.TextBottom
                                    ' Because of the two modes set just above, this point is the
                                    ' bottom centre of the text.
                                    m_PipeMtext.AlignmentPoint = m_Offset_Duljina
                                    m_PipeMtext.Rotation = ugao_strelice_cijev
                                    ' With ESS_V_TEKSTA at 1, the height is 18 drawing units with
                                    ' factor 100 and 0.18 with factor 1.
                                    m_PipeMtext.Height = 0.18 * ESS_V_TEKSTA * multiplikator
                                    ' A width factor of 0.8 narrows each character to four fifths
                                    ' of its normal width. All texts this sub creates use the same
                                    ' value.
                                    m_PipeMtext.WidthFactor = 0.8
                                    ' The length is rounded twice: once above, then again after
                                    ' division by the factor. Format "0.00" keeps trailing zeros
                                    ' and uses the current culture separator. For example, 123.456
                                    ' with factor 100 becomes 123.46, then 1.2346, and prints
                                    ' "L=1.23m" or "L=1,23m".
                                    Dim m_Duljina_Cijevi_string As Decimal = System.Math.Round((m_Duljina_Cijevi * 1) / multiplikator, 2)
                                    m_PipeMtext.TextString = "L=" & Format(m_Duljina_Cijevi_string, "0.00") & "m"
                                    ' The label layer name is the same one given to kreiraj_lejer
                                    ' and searched by SelectAll above, so these entities are found
                                    ' by the erase step of the next run.
                                    m_PipeMtext.Layer = oLine.Layer & "_T_CIJEVI"

                                    btr.AppendEntity(m_PipeMtext)
                                    ' AppendEntity adds the text to model space, and
                                    ' AddNewlyCreatedDBObject hands it to the transaction, so it
                                    ' is kept or dropped together with everything else. Its XData
                                    ' is attached further down, after the entity is already in the
                                    ' database.
                                    Trans.AddNewlyCreatedDBObject(m_PipeMtext, True)

                                    ' uzimam sloj i prebacujem ga naprijed
                                    Dim m_Offset_SLOJ As Point3d = PolarPoint(m_Pipe_Point, -1.57079633 + ugao_strelice_cijev, ((0.16 * multiplikator / 2) + (0.04 * multiplikator)) * ESS_V_TEKSTA)

                                    ' The diameter text sits on the side opposite the length text,
                                    ' at (0.16 × factor / 2 + 0.04 × factor) × ESS_V_TEKSTA toward
                                    ' the angle − 90°. With factor 100 that is 8 + 4 = 12 ×
                                    ' ESS_V_TEKSTA, against 8 for the length text. Top alignment
                                    ' makes it hang away from the pipe.
                                    Dim m_Mtext_SLOJ As Teigha.DatabaseServices.DBText = New Teigha.DatabaseServices.DBText()
                                    m_Mtext_SLOJ.SetDatabaseDefaults(m_Database)

                                    m_Mtext_SLOJ.HorizontalMode = TextHorizontalMode.TextCenter
                                    m_Mtext_SLOJ.VerticalMode = TextVerticalMode.TextTop

                                    m_Mtext_SLOJ.AlignmentPoint = m_Offset_SLOJ
                                    m_Mtext_SLOJ.Rotation = ugao_strelice_cijev
                                    m_Mtext_SLOJ.Height = 0.18 * ESS_V_TEKSTA * multiplikator
                                    m_Mtext_SLOJ.WidthFactor = 0.8

                                    ' Composition rules. With neither CheckBox4 nor CheckBox5
                                    ' ticked the text is "DN" plus field 5. CheckBox4 alone puts
                                    ' field 4 in front. CheckBox5 alone appends "SN" plus field 6.
                                    ' Both ticked give the full form, with "DN/ID" or "DN/OD" when
                                    ' field 30 says so.
                                    m_Mtext_SLOJ.TextString = "DN" & m_PipeH
                                    ' Worked example with field 4 "PVC", field 5 "110" and field 6
                                    ' "8". With no box ticked the text is "DN110". CheckBox4 alone
                                    ' gives "PVC DN110", and CheckBox5 alone gives "DN110 SN8".
                                    ' Both ticked with field 30 "OD" give "PVC DN/OD 110 SN8", and
                                    ' both ticked with any other field 30 give "PVC DN110 SN8".
                                    ' The three If tests exclude each other, so at most one of
                                    ' them replaces the default text.
                                    If mypalleteWD.CheckBox4.Checked = True And mypalleteWD.CheckBox5.Checked = False Then
                                        ' When field 4 ends in "KOR", its last four characters are
                                        ' dropped, which is the suffix plus the one before it:
                                        ' "ABC-KOR" prints "ABC".
                                        If Right(m_PipeG, 3) = "KOR" Then
                                            ' If field 4 is exactly "KOR", its length is 3, and
                                            ' Max turns the count of −1 into 0. Left then returns
                                            ' an empty string, so the text starts with a space: "
                                            ' DN110". Right on a string shorter than three
                                            ' characters returns the whole string, which then
                                            ' cannot equal "KOR".
                                            m_Mtext_SLOJ.TextString = Left(m_PipeG, System.Math.Max(0, m_PipeG.Length - 4)) & " " & "DN" & m_PipeH
                                        Else
                                            m_Mtext_SLOJ.TextString = m_PipeG & " " & "DN" & m_PipeH
                                        End If
                                    End If

                                    If mypalleteWD.CheckBox4.Checked = False And mypalleteWD.CheckBox5.Checked = True Then
                                        ' CheckBox5 alone never shows field 4, so the "KOR"
                                        ' trimming does not arise in this form.
                                        m_Mtext_SLOJ.TextString = "DN" & m_PipeH & " " & "SN" & m_PipeI
                                    End If

                                    If mypalleteWD.CheckBox4.Checked = True And mypalleteWD.CheckBox5.Checked = True Then
                                        ' Field 30 is inserted only when it is exactly "ID" or
                                        ' "OD". The separator swap above leaves these two values
                                        ' unchanged.
                                        If m_Separator = "ID" Or m_Separator = "OD" Then
                                            If Right(m_PipeG, 3) = "KOR" Then
                                                ' Here "DN/" is followed by field 30 and a space
                                                ' before field 5, so the number stands apart from
                                                ' the prefix, unlike the plain "DN110" forms.
                                                m_Mtext_SLOJ.TextString = Left(m_PipeG, System.Math.Max(0, m_PipeG.Length - 4)) & " " & "DN/" & m_Separator & " " & m_PipeH & " " & "SN" & m_PipeI
                                            Else
                                                m_Mtext_SLOJ.TextString = m_PipeG & " " & "DN/" & m_Separator & " " & m_PipeH & " " & "SN" & m_PipeI
                                            End If
                                        Else
                                            ' In this form field 4 is printed whole; the "KOR"
                                            ' trimming applies only to the material-only form and
                                            ' the ID/OD form.
                                            m_Mtext_SLOJ.TextString = m_PipeG & " " & "DN" & m_PipeH & " " & "SN" & m_PipeI
                                        End If
                                    End If

                                    m_Mtext_SLOJ.Layer = oLine.Layer & "_T_CIJEVI"

                                    btr.AppendEntity(m_Mtext_SLOJ)
                                    Trans.AddNewlyCreatedDBObject(m_Mtext_SLOJ, True)

                                    ' Arrow base point: 0.08 + 0.3 = 0.38 × factor × ESS_V_TEKSTA
                                    ' from the pipe midpoint, on the same side as the length text.
                                    ' The shaft starts 0.55 behind this point and runs 1.05 along
                                    ' the pipe angle, so it ends 0.50 ahead. Its tip always points
                                    ' from the pipe's start toward its end. With factor 100 the
                                    ' shaft is 105 × ESS_V_TEKSTA long.
                                    Dim m_Duljina_Cijevi_Offset As Point3d = PolarPoint(m_Pipe_Point, 1.57079633 + ugao_strelice_cijev, (((0.16 * multiplikator) / 2) * ESS_V_TEKSTA) + ((0.3 * multiplikator) * ESS_V_TEKSTA))
                                    ' Moving by −π + angle points straight back along the pipe, so
                                    ' the shaft start lies 0.55 × factor × ESS_V_TEKSTA behind the
                                    ' base point.
                                    Dim m_Duljina_Cijevi_Line_Pocetak As Point3d = PolarPoint(m_Duljina_Cijevi_Offset, -3.1415926535898 + ugao_strelice_cijev, (0.55 * multiplikator) * ESS_V_TEKSTA)
                                    Dim m_Duljina_Cijevi_Line_Kraj As Point3d = PolarPoint(m_Duljina_Cijevi_Line_Pocetak, 0 + ugao_strelice_cijev, (1.05 * multiplikator) * ESS_V_TEKSTA)

                                    ' The shaft is a plain LINE and later receives ESScad XData. A
                                    ' later user selection can therefore include it, and it is
                                    ' then read and passed over by the "CIJEV" test.
                                    Dim m_LinijaDuljine As Line = New Line(m_Duljina_Cijevi_Line_Pocetak, m_Duljina_Cijevi_Line_Kraj)
                                    m_LinijaDuljine.SetDatabaseDefaults(m_Database)
                                    m_LinijaDuljine.Visible = True
                                    m_LinijaDuljine.Layer = oLine.Layer & "_T_CIJEVI"
                                    btr.AppendEntity(m_LinijaDuljine)
                                    Trans.AddNewlyCreatedDBObject(m_LinijaDuljine, True)

                                    ' A single barb leaves the tip at the pipe angle + 135°, 0.15
                                    ' × factor × ESS_V_TEKSTA long. It points back along the shaft
                                    ' on the side away from the pipe.
                                    Dim m_Duljina_Cijevi_Mala_Line_Kraj As Point3d = PolarPoint(m_Duljina_Cijevi_Line_Kraj, (ugao_strelice_cijev + 0.785398163) + 1.57079633, (0.15 * multiplikator) * ESS_V_TEKSTA)
                                    ' Worked example for a pipe drawn toward +X (angle 0). The
                                    ' arrow base lies on the +Y side, and the shaft runs toward
                                    ' +X. The barb leaves the tip at 135°, back toward −X and
                                    ' further out on +Y, away from the pipe.
                                    Dim m_LinijaDuljineMala As Line = New Line(m_Duljina_Cijevi_Line_Kraj, m_Duljina_Cijevi_Mala_Line_Kraj)
                                    m_LinijaDuljineMala.SetDatabaseDefaults(m_Database)
                                    m_LinijaDuljineMala.Visible = True
                                    m_LinijaDuljineMala.Layer = oLine.Layer & "_T_CIJEVI"
                                    btr.AppendEntity(m_LinijaDuljineMala)
                                    Trans.AddNewlyCreatedDBObject(m_LinijaDuljineMala, True)

                                    ' uzimam promjer
                                    Dim m_Mtext_Promjer As Teigha.DatabaseServices.DBText = New Teigha.DatabaseServices.DBText()
                                    m_Mtext_Promjer.SetDatabaseDefaults(m_Database)

                                    m_Mtext_Promjer.HorizontalMode = TextHorizontalMode.TextCenter
                                    m_Mtext_Promjer.VerticalMode = TextVerticalMode.TextBottom
                                    ' The slope text is bottom-aligned on the arrow's base point,
                                    ' so it stands on the shaft on the side away from the pipe. It
                                    ' is smaller than the other texts: 0.15 instead of 0.18 ×
                                    ' factor × ESS_V_TEKSTA.
                                    m_Mtext_Promjer.AlignmentPoint = m_Duljina_Cijevi_Offset
                                    m_Mtext_Promjer.Rotation = ugao_strelice_cijev
                                    m_Mtext_Promjer.Height = 0.15 * ESS_V_TEKSTA * multiplikator
                                    m_Mtext_Promjer.WidthFactor = 0.8
                                    ' Field 8 is printed as text after the separator swap.
                                    ' Whatever it holds appears before the sign, so a field still
                                    ' at its initial value prints "0%". A stored "1.5" prints
                                    ' "1.5%" under a dot culture and "1,5%" under a comma culture.
                                    m_Mtext_Promjer.TextString = m_PipeK_P & "%"
                                    m_Mtext_Promjer.Layer = oLine.Layer & "_T_CIJEVI"

                                    btr.AppendEntity(m_Mtext_Promjer)
                                    Trans.AddNewlyCreatedDBObject(m_Mtext_Promjer, True)

                                    ' Label XData layout: index 0 is the application name, 1 is
                                    ' the pipe identifier, 2 is "TEKST CIJEVI", and 3 is the role
                                    ' tag (PAD, LIN2, LIN1, DN or DULJINA). Indexes 4 to 30 hold
                                    ' "#". The 31 entries line up with the 30 fields the reader
                                    ' loop above walks, and the erase check there depends on
                                    ' indexes 1 and 2.
                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    ' m_Xdata_Pipe goes into index 1 exactly as read, without the
                                    ' separator swap. This is the value the erase test compares
                                    ' with m_Label_Pipe on the next run.
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "PAD")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    ' The buffer is made right after all 31 slots are set for the
                                    ' PAD role. The array is refilled for the next role only after
                                    ' this entity's XData has been assigned.
                                    Dim xRec As New ResultBuffer(numbers)
                                    ' Assigning XData under "ESScad" needs that name registered.
                                    ' The check at the top of the selection loop has ensured this
                                    ' within the same transaction.
                                    m_Mtext_Promjer.XData = xRec

                                    ' The table is fetched read-only. Each registration block
                                    ' below calls UpgradeOpen only while the pipe identifier is
                                    ' still missing.
                                    Dim Appreg As RegAppTable = CType(Trans.GetObject(m_Database.RegAppTableId, OpenMode.ForRead), RegAppTable)

                                    ' The pipe identifier is also used as an application name. It
                                    ' has to be in the registered application table before XData
                                    ' under that name is assigned, or the assignment is rejected.
                                    ' After the first registration in a run, the later checks in
                                    ' this branch find the name already present.
                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        ' The pipe identifier becomes a registered application
                                        ' name here, so its text is subject to the same naming
                                        ' rules as any registered application name. The new record
                                        ' belongs to Trans and is kept or dropped with everything
                                        ' else.
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    ' xRec12 holds two entries: the pipe identifier as the
                                    ' application name, and the same identifier as a string. In
                                    ' this branch it is built only here and is then assigned to
                                    ' all five new entities.
                                    Dim xRec12 As ResultBuffer
                                    Dim cPref(1) As TypedValue
                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    xRec12 = New ResultBuffer(cPref)
                                    ' Assigning XData replaces only the sections for the
                                    ' applications named in the buffer. The ElneVo section set
                                    ' just before is kept, and a second section under the pipe
                                    ' identifier, holding that identifier, is added.
                                    m_Mtext_Promjer.XData = xRec12

                                    ' Role tags map to entities as follows: PAD on the slope text,
                                    ' LIN2 on the barb, LIN1 on the shaft, DN on the diameter text
                                    ' and DULJINA on the length text. Each entity gets its tagged
                                    ' ESScad section before the pipe-identifier section is added.
                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "LIN2")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    Dim xRec1 As New ResultBuffer(numbers)
                                    ' The barb line receives the LIN2 tag.
                                    m_LinijaDuljineMala.XData = xRec1

                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    ' These two assignments store the same values in cPref again.
                                    ' xRec12 is not rebuilt from them, and the next line reuses
                                    ' the buffer built for the slope text.
                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    m_LinijaDuljineMala.XData = xRec12

                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "LIN1")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    Dim xRec11 As New ResultBuffer(numbers)
                                    ' The arrow shaft receives the LIN1 tag.
                                    m_LinijaDuljine.XData = xRec11

                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    m_LinijaDuljine.XData = xRec12

                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "DN")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    Dim xRec111 As New ResultBuffer(numbers)
                                    ' The diameter text receives the DN tag.
                                    m_Mtext_SLOJ.XData = xRec111

                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    m_Mtext_SLOJ.XData = xRec12

                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "DULJINA")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    Dim xRec1112 As New ResultBuffer(numbers)
                                    ' The length text receives the DULJINA tag. It is the last of
                                    ' the five entities for this pipe.
                                    m_PipeMtext.XData = xRec1112

                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    ' From here on, each of the five new entities holds two
                                    ' sections: "ESScad" with 31 entries, and one named after the
                                    ' pipe identifier.
                                    m_PipeMtext.XData = xRec12

                                Else

                                    ' The length text moves to the angle − 90° side and its
                                    ' rotation drops by π. With the turned rotation, that side is
                                    ' still above the text when read, so the layout looks the same
                                    ' as in the first branch.
                                    m_Offset_Duljina = PolarPoint(m_Pipe_Point, -1.57079633 + ugao_strelice_cijev, ((0.16 * multiplikator) / 2) * ESS_V_TEKSTA)

                                    ' The Else branch builds the same five entities, with the same
                                    ' sizes, texts and XData. It differs only in the side each
                                    ' piece sits on, the text rotation and the barb direction.
                                    Dim m_PipeMtext As Teigha.DatabaseServices.DBText = New Teigha.DatabaseServices.DBText()
                                    m_PipeMtext.SetDatabaseDefaults(m_Database)

                                    m_PipeMtext.HorizontalMode = TextHorizontalMode.TextCenter
                                    m_PipeMtext.VerticalMode = TextVerticalMode.TextBottom
                                    m_PipeMtext.AlignmentPoint = m_Offset_Duljina
                                    ' Subtracting π turns the text by half a turn. A pipe drawn
                                    ' toward −X (angle π) gets rotation 0 and reads left to right.
                                    ' One drawn toward −Y (angle 3π/2) gets π/2 and reads upward.
                                    m_PipeMtext.Rotation = (ugao_strelice_cijev - 3.14159265)
                                    m_PipeMtext.Height = 0.18 * ESS_V_TEKSTA * multiplikator
                                    m_PipeMtext.WidthFactor = 0.8

                                    Dim m_Duljina_Cijevi_string As Decimal = System.Math.Round((m_Duljina_Cijevi * 1) / multiplikator, 2)
                                    ' The rounding and formatting are the same as in the first
                                    ' branch, so the printed length does not depend on which
                                    ' branch was taken.
                                    m_PipeMtext.TextString = "L=" & Format(m_Duljina_Cijevi_string, "0.00") & "m"
                                    m_PipeMtext.Layer = oLine.Layer & "_T_CIJEVI"

                                    btr.AppendEntity(m_PipeMtext)
                                    Trans.AddNewlyCreatedDBObject(m_PipeMtext, True)

                                    ' uzimam sloj i sada ga prebacujem uz cijev jer je okrenuto u drugu stranu
                                    Dim m_Offset_SLOJ As Point3d = PolarPoint(m_Pipe_Point, 1.57079633 + ugao_strelice_cijev, ((0.16 * multiplikator / 2) + (0.04 * multiplikator)) * ESS_V_TEKSTA)

                                    ' The base point of this text lies on the angle + 90° side, at
                                    ' the same 12 × ESS_V_TEKSTA distance (factor 100) as in the
                                    ' first branch. With the text turned by π, that side is below
                                    ' it when read, so top alignment still makes it hang away from
                                    ' the pipe.
                                    Dim m_Mtext_SLOJ As Teigha.DatabaseServices.DBText = New Teigha.DatabaseServices.DBText()
                                    m_Mtext_SLOJ.SetDatabaseDefaults(m_Database)

                                    m_Mtext_SLOJ.HorizontalMode = TextHorizontalMode.TextCenter
                                    m_Mtext_SLOJ.VerticalMode = TextVerticalMode.TextTop

                                    m_Mtext_SLOJ.AlignmentPoint = m_Offset_SLOJ
                                    m_Mtext_SLOJ.Rotation = (ugao_strelice_cijev - 3.14159265)
                                    m_Mtext_SLOJ.Height = 0.18 * ESS_V_TEKSTA * multiplikator
                                    m_Mtext_SLOJ.WidthFactor = 0.8
                                    ' The diameter text is composed case for case as in the first
                                    ' branch, including the "KOR" trimming and the ID/OD form.
                                    m_Mtext_SLOJ.TextString = "DN" & m_PipeH
                                    If mypalleteWD.CheckBox4.Checked = True And mypalleteWD.CheckBox5.Checked = False Then
                                        If Right(m_PipeG, 3) = "KOR" Then
                                            m_Mtext_SLOJ.TextString = Left(m_PipeG, System.Math.Max(0, m_PipeG.Length - 4)) & " " & "DN" & m_PipeH
                                        Else
                                            m_Mtext_SLOJ.TextString = m_PipeG & " " & "DN" & m_PipeH
                                        End If
                                    End If

                                    If mypalleteWD.CheckBox4.Checked = False And mypalleteWD.CheckBox5.Checked = True Then
                                        m_Mtext_SLOJ.TextString = "DN" & m_PipeH & " " & "SN" & m_PipeI
                                    End If

                                    If mypalleteWD.CheckBox4.Checked = True And mypalleteWD.CheckBox5.Checked = True Then
                                        If m_Separator = "ID" Or m_Separator = "OD" Then
                                            If Right(m_PipeG, 3) = "KOR" Then
                                                m_Mtext_SLOJ.TextString = Left(m_PipeG, System.Math.Max(0, m_PipeG.Length - 4)) & " " & "DN/" & m_Separator & " " & m_PipeH & " " & "SN" & m_PipeI
                                            Else
                                                m_Mtext_SLOJ.TextString = m_PipeG & " " & "DN/" & m_Separator & " " & m_PipeH & " " & "SN" & m_PipeI
                                            End If
                                        Else
                                            m_Mtext_SLOJ.TextString = m_PipeG & " " & "DN" & m_PipeH & " " & "SN" & m_PipeI
                                        End If
                                    End If

                                    m_Mtext_SLOJ.Layer = oLine.Layer & "_T_CIJEVI"

                                    btr.AppendEntity(m_Mtext_SLOJ)
                                    Trans.AddNewlyCreatedDBObject(m_Mtext_SLOJ, True)

                                    ' In this branch the arrow sits on the angle − 90° side. The
                                    ' shaft still starts 0.55 behind the base point, since adding
                                    ' π gives the same direction as subtracting it, and it runs
                                    ' along the pipe angle. So the arrow keeps pointing from the
                                    ' pipe's start to its end even though the texts are turned.
                                    Dim m_Duljina_Cijevi_Offset_Mapa As Point3d = PolarPoint(m_Pipe_Point, (-1.57079633 + ugao_strelice_cijev), (((0.16 * multiplikator) / 2) * ESS_V_TEKSTA) + ((0.3 * multiplikator) * ESS_V_TEKSTA))
                                    Dim m_Duljina_Cijevi_Line_Pocetak As Point3d = PolarPoint(m_Duljina_Cijevi_Offset_Mapa, 3.1415926535898 + ugao_strelice_cijev, (0.55 * multiplikator) * ESS_V_TEKSTA)
                                    ' The shaft still ends 0.50 × factor × ESS_V_TEKSTA ahead of
                                    ' the base point along the pipe angle.
                                    Dim m_Duljina_Cijevi_Line_Kraj As Point3d = PolarPoint(m_Duljina_Cijevi_Line_Pocetak, 0 + ugao_strelice_cijev, (1.05 * multiplikator) * ESS_V_TEKSTA)

                                    Dim m_LinijaDuljine As Line = New Line(m_Duljina_Cijevi_Line_Pocetak, m_Duljina_Cijevi_Line_Kraj)
                                    m_LinijaDuljine.SetDatabaseDefaults(m_Database)
                                    m_LinijaDuljine.Visible = True
                                    m_LinijaDuljine.Layer = oLine.Layer & "_T_CIJEVI"
                                    btr.AppendEntity(m_LinijaDuljine)
                                    Trans.AddNewlyCreatedDBObject(m_LinijaDuljine, True)

                                    ' The barb is mirrored to the pipe angle − 135°, so it stays
                                    ' on the side away from the pipe.
                                    Dim m_Duljina_Cijevi_Mala_Line_Kraj As Point3d = PolarPoint(m_Duljina_Cijevi_Line_Kraj, (ugao_strelice_cijev - 0.78539816) - 1.57079633, (0.15 * multiplikator) * ESS_V_TEKSTA)
                                    ' Worked example for a pipe drawn toward −X (angle π). The
                                    ' arrow base lies on the +Y side, and the shaft runs toward
                                    ' −X. The barb leaves the tip at π − 135° = 45°, back toward
                                    ' +X and further out on +Y.
                                    Dim m_LinijaDuljineMala As Line = New Line(m_Duljina_Cijevi_Line_Kraj, m_Duljina_Cijevi_Mala_Line_Kraj)
                                    m_LinijaDuljineMala.SetDatabaseDefaults(m_Database)
                                    m_LinijaDuljineMala.Visible = True
                                    m_LinijaDuljineMala.Layer = oLine.Layer & "_T_CIJEVI"
                                    btr.AppendEntity(m_LinijaDuljineMala)
                                    Trans.AddNewlyCreatedDBObject(m_LinijaDuljineMala, True)

                                    ' uzimam promjer
                                    Dim m_Mtext_Promjer_Mapa As Teigha.DatabaseServices.DBText = New Teigha.DatabaseServices.DBText()
                                    m_Mtext_Promjer_Mapa.SetDatabaseDefaults(m_Database)

                                    m_Mtext_Promjer_Mapa.HorizontalMode = TextHorizontalMode.TextCenter
                                    m_Mtext_Promjer_Mapa.VerticalMode = TextVerticalMode.TextBottom
                                    ' With the turned rotation, bottom alignment still puts this
                                    ' text on the shaft's side away from the pipe.
                                    m_Mtext_Promjer_Mapa.AlignmentPoint = m_Duljina_Cijevi_Offset_Mapa
                                    ' The slope text uses the same turned rotation as the other
                                    ' two texts, so all three read the same way while the arrow
                                    ' keeps the pipe's actual direction.
                                    m_Mtext_Promjer_Mapa.Rotation = (ugao_strelice_cijev - 3.14159265)
                                    m_Mtext_Promjer_Mapa.Height = 0.15 * ESS_V_TEKSTA * multiplikator
                                    m_Mtext_Promjer_Mapa.WidthFactor = 0.8
                                    ' As in the first branch, field 8 is printed as text followed
                                    ' by "%". The result is "0%" when the field still holds its
                                    ' initial value.
                                    m_Mtext_Promjer_Mapa.TextString = m_PipeK_P & "%"
                                    m_Mtext_Promjer_Mapa.Layer = oLine.Layer & "_T_CIJEVI"

                                    btr.AppendEntity(m_Mtext_Promjer_Mapa)
                                    Trans.AddNewlyCreatedDBObject(m_Mtext_Promjer_Mapa, True)

                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "PAD")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    Dim xRec As New ResultBuffer(numbers)
                                    ' The slope text gets its PAD tag first. The pipe-identifier
                                    ' section is added after the registration check below.
                                    m_Mtext_Promjer_Mapa.XData = xRec

                                    ' The same registration, second XData section and tag layout
                                    ' as in the first branch, so the erase check finds these
                                    ' labels on the next run.
                                    Dim Appreg As RegAppTable = CType(Trans.GetObject(m_Database.RegAppTableId, OpenMode.ForRead), RegAppTable)

                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    ' In this branch too, xRec12 is built once and then assigned
                                    ' to each of the four other entities below.
                                    Dim xRec12 As ResultBuffer
                                    Dim cPref(1) As TypedValue
                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    xRec12 = New ResultBuffer(cPref)
                                    m_Mtext_Promjer_Mapa.XData = xRec12

                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "LIN2")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    Dim xRec1 As New ResultBuffer(numbers)
                                    ' The barb line receives the LIN2 tag.
                                    m_LinijaDuljineMala.XData = xRec1

                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    m_LinijaDuljineMala.XData = xRec12

                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "LIN1")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    Dim xRec11 As New ResultBuffer(numbers)
                                    ' The arrow shaft receives the LIN1 tag.
                                    m_LinijaDuljine.XData = xRec11

                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    m_LinijaDuljine.XData = xRec12

                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "DN")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    Dim xRec111 As New ResultBuffer(numbers)
                                    ' The diameter text receives the DN tag.
                                    m_Mtext_SLOJ.XData = xRec111

                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    m_Mtext_SLOJ.XData = xRec12

                                    numbers(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad")
                                    numbers(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    numbers(2) = New TypedValue(DxfCode.ExtendedDataAsciiString, "TEKST CIJEVI")
                                    numbers(3) = New TypedValue(DxfCode.ExtendedDataAsciiString, "DULJINA")
                                    numbers(4) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(5) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(6) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(7) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(8) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(9) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(10) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(11) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(12) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(13) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(14) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(15) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(16) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(17) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(18) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(19) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(20) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(21) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(22) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(23) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(24) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(25) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(26) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(27) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(28) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(29) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")
                                    numbers(30) = New TypedValue(DxfCode.ExtendedDataAsciiString, "#")

                                    Dim xRec1112 As New ResultBuffer(numbers)
                                    ' The length text receives the DULJINA tag. With the
                                    ' assignment below, all five entities of this branch carry the
                                    ' same two sections as in the first branch.
                                    m_PipeMtext.XData = xRec1112

                                    If Not Appreg.Has(m_Xdata_Pipe) Then
                                        Appreg.UpgradeOpen()
                                        Dim RegAppRecord As New RegAppTableRecord
                                        RegAppRecord.Name = m_Xdata_Pipe
                                        Appreg.Add(RegAppRecord)
                                        Trans.AddNewlyCreatedDBObject(RegAppRecord, True)
                                    End If

                                    cPref(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, m_Xdata_Pipe)
                                    cPref(1) = New TypedValue(DxfCode.ExtendedDataAsciiString, m_Xdata_Pipe)
                                    m_PipeMtext.XData = xRec12

                                End If
                            End If
                        End If

                    End If

                Next

            End If

            ' The commit also covers lines that were only scanned or whose labels were only
            ' erased.
            Trans.Commit()
        End Using

    End Sub

End Module
