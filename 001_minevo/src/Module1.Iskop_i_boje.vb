' Holds two interactive commands and two helpers. iskop asks the user to pick a block reference
' and reads values from the extended data stored on it under an application name made from the
' block's layer name plus "_N". When the marker value in that data is "POINTER", it hands the
' dimension values to crtanje_uzduznog_module.izracun_iskopa. mjenjaj_boju_kanala asks the user to
' pick any entity, opens a color dialog preset to that entity's layer color, and writes the chosen
' color back through promjena_boje_lejera. The two helper functions each open their own
' transaction to look up a layer by name.
Imports System.Windows.Forms
Imports Bricscad.EditorInput
Imports ESS.Tables
Imports ESS.Database
Imports System.Math
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports ESS.Annotation
Imports ESS.Symbols
Imports ESS.Labels
Imports ESS.Styles
Imports Teigha.Colors
Imports Bricscad.Windows
Partial Module Module1

#Region "CPV"

    ''' <summary>
    ''' iskop also sets the module-level values objekt, vrati_tocku_uzduzni and d_iskopa_za_iskop,
    ''' so other code that uses them depends on this command having run first.
    ''' </summary>
    Public Sub iskop()
        PROMJENA_CELIJE = 0
        Dim promjena_dimenzije_s As String
        promjena_dimenzije_s = "3"
        Dim promjena_dimenzije, promjena_velicine_podloge, promjena_visine_vode As Double
        Dim ime_fajla As String
        Dim promjena_visine_vode_s As String
        Dim promjena_particije_pokazivac As String = ""

        '********************************************************
        'preuzmi objekt
        '*******************************************************
        promjena_dimenzije = 0.1
        ' These defaults stay in effect for any position that the extended data does not supply.
        promjena_velicine_podloge = 1.0
        promjena_visine_vode_s = "1"

        Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim obj = New Bricscad.EditorInput.PromptEntityOptions(vbLf & "Oznacite pokazivac uzduznog profila :")
        Dim edit = acDoc.Editor
        obj.SetRejectMessage("Niste oznacili dobar objekat:" + Chr(13) + Chr(10))
        ' The True argument requires an exact type match, so only plain BlockReference entities
        ' can be picked.
        obj.AddAllowedClass(GetType(Teigha.DatabaseServices.BlockReference), True)
        Dim resul As Object = edit.GetEntity(obj)
        ' resul is declared as Object, so status and objectid are resolved late-bound at run time.
        Select Case resul.status
            Case Bricscad.EditorInput.PromptStatus.OK

                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

                    Dim acEnt As Teigha.DatabaseServices.Entity = CType(resul.objectid.getobject(OpenMode.ForRead), Teigha.DatabaseServices.Entity)
                    If TypeOf acEnt Is BlockReference Then
                        objekt = CType(acEnt, BlockReference)
                        vrati_tocku_uzduzni = objekt.Position
                        Dim acRegAppTbl As RegAppTable
                        acRegAppTbl = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)

                        ' Define the new table record
                        If Not acRegAppTbl.Has(objekt.Layer + "_N") Then
                            ' Add the new Registered Application
                            acRegAppTbl.UpgradeOpen()
                            ' Registering the application name makes the name valid for extended
                            ' data lookups; it only becomes permanent when the transaction is
                            ' committed.
                            Dim acRegAppTblRec As New RegAppTableRecord
                            acRegAppTblRec.Name = objekt.Layer + "_N"
                            acRegAppTbl.Add(acRegAppTblRec)
                            acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                        End If

                        Dim pozicija_xdata As Integer = 0
                        Dim rbresBuffer As ResultBuffer = acEnt.GetXDataForApplication(objekt.Layer + "_N")

                        ' The entity has no extended data under this name. Disposing the
                        ' transaction without Commit aborts it, which also undoes any application
                        ' record added above.
                        If rbresBuffer Is Nothing Then
                            acRegAppTbl.Dispose()
                            acTrans.Dispose()
                            Exit Sub
                        End If

                        Dim ime = ""
                        ' Index 0 holds the application name, so the values start at index 1.
                        ' Example: [name, "1", "1.0", "0.25", "POINTER", "3"] sets
                        ' promjena_dimenzije to 0.25 and ime to "POINTER". If a value cannot be
                        ' parsed, CDbl throws.
                        For Each tvValue As TypedValue In rbresBuffer

                            If pozicija_xdata = 1 Then
                                promjena_visine_vode_s = tvValue.Value.ToString()
                            End If
                            If pozicija_xdata = 2 Then
                                promjena_velicine_podloge = CDbl(tvValue.Value.ToString())
                            End If
                            If pozicija_xdata = 3 Then
                                promjena_dimenzije = CDbl(tvValue.Value.ToString())
                            End If

                            If pozicija_xdata = 4 Then
                                ime = tvValue.Value.ToString()
                            End If

                            If pozicija_xdata = 5 Then
                                promjena_dimenzije_s = tvValue.Value.ToString()
                            End If

                            pozicija_xdata = pozicija_xdata + 1
                        Next

                        If ime = "POINTER" Then
                            ' Mid is 1-based, so this drops the first 10 characters of the layer
                            ' name. For a 15-character name it returns the last 5. For a
                            ' 10-character name it returns an empty string. For a shorter name the
                            ' length argument is negative and Mid throws.
                            ime_fajla = Mid(objekt.Layer.ToString, 11, objekt.Layer.ToString.Length - 10)
                            d_iskopa_za_iskop = promjena_dimenzije
                            crtanje_uzduznog_module.izracun_iskopa(objekt.Layer.ToString, promjena_dimenzije, promjena_dimenzije_s, ime_fajla)
                        End If

                    End If


                    ' Commit keeps the application record if one was added, even when the marker
                    ' is not "POINTER".
                    acTrans.Commit()
                    acTrans.Dispose()
                End Using

                Exit Select
            Case Bricscad.EditorInput.PromptStatus.Cancel
                Exit Sub
            Case Bricscad.EditorInput.PromptStatus.Error
                Exit Sub

        End Select


    End Sub

    ''' <summary>
    ''' No allowed class is set, so any entity type can be picked. The local transaction is only
    ''' used to open the picked entity.
    ''' </summary>
    Public Sub mjenjaj_boju_kanala()

        Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim obj = New Bricscad.EditorInput.PromptEntityOptions(vbLf & "Oznacite objekt kanala :")
        Dim edit = acDoc.Editor
        obj.SetRejectMessage("Niste oznacili dobar objekat:" + Chr(13) + Chr(10))
        Dim resul As Object = edit.GetEntity(obj)
        Select Case resul.status
            Case Bricscad.EditorInput.PromptStatus.OK

                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

                    Dim acEnt As Teigha.DatabaseServices.Entity = CType(resul.objectid.getobject(OpenMode.ForRead), Teigha.DatabaseServices.Entity)
                    ' Returns the layer's Color, or 0 if no record matched.
                    Dim boja_lejera = provjera_boje_lejera1(acEnt.Layer)

                    Dim dijalog_boje As New Bricscad.Windows.ColorDialog
                    dijalog_boje.Color = boja_lejera

                    Dim res = dijalog_boje.ShowDialog()
                    If res = DialogResult.OK Then
                        ' The new color is written in a separate transaction inside
                        ' promjena_boje_lejera, independent of acTrans.
                        promjena_boje_lejera(acEnt.Layer, dijalog_boje.Color)
                    End If
                    acTrans.Commit()
                    acTrans.Dispose()

                End Using

                Exit Select
            Case Bricscad.EditorInput.PromptStatus.Cancel
                Exit Sub
            Case Bricscad.EditorInput.PromptStatus.Error
                Exit Sub

        End Select
    End Sub

    ''' <summary>
    ''' There is no return type, so the result is an Object. Each layer record is opened for writing
    ''' and its id is compared with the id that the table indexer gives for ime_l.
    ''' </summary>
    Public Function provjera_boje_lejera1(ByVal ime_l As String)

        Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)
            For Each acObjId As ObjectId In acLyrTbl
                Dim acLyrTblRec As LayerTableRecord
                acLyrTblRec = acTrans.GetObject(acObjId, OpenMode.ForWrite)
                If acObjId = acLyrTbl(ime_l) Then
                    Dim boja_lejera = acLyrTblRec.Color()
                    ' The transaction is committed and disposed before returning. The Using block
                    ' then disposes it again on exit.
                    acTrans.Commit()
                    acTrans.Dispose()
                    Return boja_lejera
                End If

            Next
            Return 0
        End Using
    End Function


    ''' <summary>
    ''' The parameters are untyped. boja_l is assigned directly to the layer's Color property.
    ''' </summary>
    Public Function promjena_boje_lejera(ByVal ime_l, ByVal boja_l)

        Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Dim acLyrTbl As LayerTable
            acLyrTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)
            For Each acObjId As ObjectId In acLyrTbl
                Dim acLyrTblRec As LayerTableRecord
                acLyrTblRec = acTrans.GetObject(acObjId, OpenMode.ForWrite)
                If acObjId = acLyrTbl(ime_l) Then
                    acLyrTblRec.Color() = boja_l

                    acTrans.Commit()
                    acTrans.Dispose()
                    ' True means the matching layer was recolored and the change was committed.
                    Return True
                End If

            Next

            ' False means the loop found no matching record; the transaction is then disposed
            ' without Commit, so nothing is written.
            Return False
        End Using
    End Function

#End Region


End Module
