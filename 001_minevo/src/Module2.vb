' Checks that channel records, kept as extended data on circles in the active drawing, are well
' formed, but only when a stored user setting asks for it. Circles tagged with the ESScad_KANAL
' application carry either one channel name or a semicolon-separated list of names. Each name
' leads to a second search for circles tagged with ESScad_KANAL plus that name. The value found
' there must be a semicolon list whose items alternately start with R and C. The first record that
' breaks this shows a warning naming the channel and ends the check, and all reads share one
' transaction on the active document's database.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.Runtime
Imports Bricscad.EditorInput
Imports Microsoft.Win32
Imports System.Math
Imports ESSCAD

Partial Module Module2

    ''' <summary>
    ''' Returns False on every path, including when every record passes, so failures show up only
    ''' through the message box. The return type is undeclared, so the value comes back as Object.
    ''' </summary>
    Public Function provjera_kanala_ESS()

        ' The check runs only when the registry value under ESScad, Provjera, Provjerakanalada is
        ' exactly DA. A missing value defaults to an empty string and skips the check.
        If GetSetting("ESScad", "Provjera", "Provjerakanalada", "") <> "DA" Then Return False

        Dim datab As Database
        Dim editor As Editor

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        datab = doc.Database
        editor = doc.Editor

        Using trans As Transaction = datab.TransactionManager.StartTransaction

            Dim Sset As SelectionSet
            Dim Sresult As PromptSelectionResult
            Dim ssfilter As SelectionFilter
            ' Two filter entries are reused by every search below: the entity type, and the
            ' extended data application name that a circle must carry.
            Dim filList(1) As TypedValue
            Dim tim As ObjectId
            Dim blNaziv As String

            Dim oIDColl As New ObjectIdCollection

            'Definicija entiteta za selekciju
            filList(0) = New TypedValue(DxfCode.Start, "Circle,")
            ' This matches only entities with extended data registered under exactly this
            ' application name. The per-channel records use longer names and are not caught by
            ' this first search.
            filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL")
            ssfilter = New SelectionFilter(filList)
            'Krecemo sa selekcijom entiteta
            editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll searches the whole drawing without prompting. When nothing matches, the
            ' status is not OK, so the loop is skipped and control goes straight to the commit.
            Sresult = editor.SelectAll(ssfilter)

            If Sresult.Status <> PromptStatus.OK Then
            Else
                Sset = Sresult.Value
                oIDColl = New ObjectIdCollection(Sset.GetObjectIds)
                For Each tim In oIDColl
                    Dim oEntity As Entity = trans.GetObject(tim, OpenMode.ForWrite)
                    Dim brojac As Integer = 0

                    ' Extended data for one application comes back with the application name as
                    ' its first entry, so position 1 holds the first stored value.
                    Dim lresbfr As ResultBuffer = oEntity.GetXDataForApplication("ESScad_KANAL") 'dobavlja listu podataka   
                    '---dobavljamo vrijednosti iz xrecorda---
                    If lresbfr Is Nothing Then
                        ' A tagged circle with no data under this name ends the whole check at
                        ' once, and the transaction is left uncommitted.
                        trans.Dispose()
                        Return False
                    End If

                    blNaziv = ""
                    ' brojac counts entries so that only the second one is kept. Later entries are
                    ' ignored, and a buffer with fewer than two entries leaves the name empty.
                    For Each TypVal As TypedValue In lresbfr
                        If brojac = 1 Then
                            blNaziv = TypVal.Value.ToString
                        End If
                        brojac += 1
                    Next
                    ' A value without a semicolon is a single channel name, and an empty value is
                    ' passed over without any further search.
                    If InStr(1, blNaziv, ";") = 0 Then
                        blNaziv = blNaziv
                        If blNaziv <> "" Then

                            Dim oIDColl2 As New ObjectIdCollection

                            'Definicija entiteta za selekciju
                            filList(0) = New TypedValue(DxfCode.Start, "Circle,")
                            ' The per-channel record lives under the base application name with
                            ' the channel name appended; for example, a name of 7 gives
                            ' ESScad_KANAL7.
                            filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & blNaziv)
                            ssfilter = New SelectionFilter(filList)
                            'Krecemo sa selekcijom entiteta
                            editor = Application.DocumentManager.MdiActiveDocument.Editor
                            Dim Sresult2 As PromptSelectionResult
                            Dim Sset2 As SelectionSet

                            Sresult2 = editor.SelectAll(ssfilter)

                            If Sresult2.Status <> PromptStatus.OK Then
                            Else
                                Sset2 = Sresult2.Value
                                oIDColl2 = New ObjectIdCollection(Sset2.GetObjectIds)
                                ' Every circle that carries this channel's record is checked. A
                                ' channel with no such circle is skipped silently, because a
                                ' selection status that is not OK falls through.
                                For Each tim2 As ObjectId In oIDColl2
                                    Dim oEntity2 As Entity = trans.GetObject(tim2, OpenMode.ForWrite)
                                    Dim brojac2 As Integer = 0

                                    ' The buffer is read under the same appended name that the
                                    ' filter used, so it lines up with the selection.
                                    Dim lresbfr2 As ResultBuffer = oEntity2.GetXDataForApplication("ESScad_KANAL" & blNaziv) 'dobavlja listu podataka   
                                    '---dobavljamo vrijednosti iz xrecorda---
                                    If lresbfr2 Is Nothing Then
                                        trans.Dispose()
                                        Return False
                                    End If

                                    Dim blNaziv2 As String = ""
                                    For Each TypVal2 As TypedValue In lresbfr2
                                        If brojac2 = 1 Then
                                            blNaziv2 = TypVal2.Value.ToString
                                        End If
                                        brojac2 += 1
                                    Next
                                    ' The per-channel value must hold at least one semicolon, so a
                                    ' single item such as R1 is rejected even though it starts
                                    ' with the right letter.
                                    If InStr(1, blNaziv2, ";") = 0 Then
                                        MsgBox("Ups došlo je do greške u zapisu KANALA " & blNaziv & ", potražite u uputstvu kako ispraviti zapis koristeći naredbu ESSFIXKANAL!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                                        trans.Dispose()
                                        Return False
                                    End If
                                    ' Split keeps empty items here, so a trailing semicolon leaves
                                    ' an empty last item that fails the prefix test. For example,
                                    ' R1;C2; splits into R1, C2 and an empty string, and the empty
                                    ' item at index 2 must start with R.
                                    Dim strLista() As String = blNaziv2.Split(";")
                                    For i = 0 To UBound(strLista)

                                        ' Iznos stays 2 for indexes 0 and 1, which the explicit i
                                        ' = 0 and i = 1 tests cover, and from index 2 onward it is
                                        ' the parity of the index. Traced through: indexes 0 and 2
                                        ' need R, and indexes 1 and 3 need C. So R1;C4;R2;C5
                                        ' passes, while R1;R2 fails at index 1.
                                        Dim Iznos As Double = 2
                                        If i >= 2 Then Iznos = i Mod 2
                                        If i = 0 Or Iznos = 0 Then
                                            If Left(strLista(i), 1) <> "R" Then
                                                MsgBox("Ups došlo je do greške u zapisu KANALA " & blNaziv & ", potražite u uputstvu kako ispraviti zapis koristeći naredbu ESSFIXKANAL!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                                                trans.Dispose()
                                                Return False
                                            End If
                                        End If
                                        If i = 1 Or Iznos = 1 Then
                                            If Left(strLista(i), 1) <> "C" Then
                                                MsgBox("Ups došlo je do greške u zapisu KANALA " & blNaziv & ", potražite u uputstvu kako ispraviti zapis koristeći naredbu ESSFIXKANAL!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                                                trans.Dispose()
                                                Return False
                                            End If
                                        End If
                                    Next

                                Next


                            End If

                        End If
                    Else


                        ' Each listed name goes through the same steps as the single-name branch.
                        ' An empty item, as from "5;", is left out.
                        Dim strlista3() As String = blNaziv.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                        ' RemoveEmptyEntries means a value made only of semicolons yields no
                        ' names, so this loop body never runs and that circle passes.
                        For j = 0 To UBound(strlista3)
                            Dim oIDColl2 As New ObjectIdCollection

                            'Definicija entiteta za selekciju
                            filList(0) = New TypedValue(DxfCode.Start, "Circle,")
                            ' Each listed name gets its own search under the base name with that
                            ' name appended, just as the single name does above.
                            filList(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad_KANAL" & strlista3(j))
                            ssfilter = New SelectionFilter(filList)
                            'Krecemo sa selekcijom entiteta
                            editor = Application.DocumentManager.MdiActiveDocument.Editor
                            Dim Sresult2 As PromptSelectionResult
                            Dim Sset2 As SelectionSet

                            Sresult2 = editor.SelectAll(ssfilter)

                            If Sresult2.Status <> PromptStatus.OK Then
                            Else
                                Sset2 = Sresult2.Value
                                oIDColl2 = New ObjectIdCollection(Sset2.GetObjectIds)
                                For Each tim2 As ObjectId In oIDColl2
                                    Dim oEntity2 As Entity = trans.GetObject(tim2, OpenMode.ForWrite)
                                    Dim brojac2 As Integer = 0

                                    ' This reads under the same appended name as the filter for
                                    ' this list item.
                                    Dim lresbfr2 As ResultBuffer = oEntity2.GetXDataForApplication("ESScad_KANAL" & strlista3(j)) 'dobavlja listu podataka   
                                    '---dobavljamo vrijednosti iz xrecorda---
                                    If lresbfr2 Is Nothing Then
                                        trans.Dispose()
                                        Return False
                                    End If

                                    Dim blNaziv2 As String = ""
                                    For Each TypVal2 As TypedValue In lresbfr2
                                        If brojac2 = 1 Then
                                            blNaziv2 = TypVal2.Value.ToString
                                        End If
                                        brojac2 += 1
                                    Next
                                    If InStr(1, blNaziv2, ";") = 0 Then
                                        ' The warnings in this branch name the current list item
                                        ' rather than the whole semicolon list, which tells the
                                        ' user which channel to repair with ESSFIXKANAL.
                                        MsgBox("Ups došlo je do greške u zapisu KANALA " & strlista3(j) & ", potražite u uputstvu kako ispraviti zapis koristeći naredbu ESSFIXKANAL!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                                        trans.Dispose()
                                        Return False
                                    End If
                                    Dim strLista() As String = blNaziv2.Split(";")
                                    ' These are the same alternating R and C prefix rules as the
                                    ' single-name branch, applied to this item's record.
                                    For i = 0 To UBound(strLista)

                                        Dim Iznos As Double = 2
                                        If i >= 2 Then Iznos = i Mod 2

                                        If i = 0 Or Iznos = 0 Then
                                            If Left(strLista(i), 1) <> "R" Then
                                                MsgBox("Ups došlo je do greške u zapisu KANALA " & strlista3(j) & ", potražite u uputstvu kako ispraviti zapis koristeći naredbu ESSFIXKANAL!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                                                trans.Dispose()
                                                Return False
                                            End If
                                        End If
                                        If i = 1 Or Iznos = 1 Then
                                            If Left(strLista(i), 1) <> "C" Then
                                                MsgBox("Ups došlo je do greške u zapisu KANALA " & strlista3(j) & ", potražite u uputstvu kako ispraviti zapis koristeći naredbu ESSFIXKANAL!", MsgBoxStyle.OkOnly, "ESScad - Upozorenje")
                                                trans.Dispose()
                                                Return False
                                            End If
                                        End If
                                    Next

                                Next


                            End If

                        Next
                    End If


                Next


            End If

            ' This is reached only when every record passed or nothing matched. Nothing was
            ' changed, so the commit only ends the transaction.
            trans.Commit()
            trans.Dispose()

        End Using
        ' A passing check also returns False, the same value as every early exit.
        Return False

    End Function


End Module
