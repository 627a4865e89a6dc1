' Manages layers of the active drawing and queues plugin commands. The layer routines read the
' layer table inside a transaction. Some find a layer, either the current one or one named by the
' caller, and make it visible and editable. Others add a missing layer, with a fixed colour index
' or one taken from ESS_BROJ_KANALA_K, and one reads a layer's colour name. Changes are kept only
' when a routine commits; a transaction left uncommitted is aborted when its Using block ends. The
' _sub routines cancel any running command and queue a named command on the command line.
Imports Teigha.DatabaseServices
Imports Teigha.Colors
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports System.Math
Imports Bricscad.EditorInput
Imports minevo.Module_KreirajSkriptu 'iz ATTBLOK.VB
Imports System.Management

Partial Friend Module Module1





    ''' <summary>
    ''' Finds the current layer, stores its name in strLejer and makes it shown, unlocked and on.
    ''' The declared return type is String, so the Boolean results come back as "True" or "False".
    ''' </summary>
    Public Function provjera_GL_lejera() As String
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim layerTbl As LayerTable
        Dim x As Object
        ' Clayer holds the ObjectId of the current layer, which is compared with each record id
        ' below.
        x = acCurDb.Clayer
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            layerTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)
            ' Iterate through the layer table looking for the current layer
            For Each layerId As ObjectId In layerTbl
                Dim layerTblRcd As LayerTableRecord = acTrans.GetObject(layerId, OpenMode.ForWrite)
                If layerId = x Then

                    strLejer = layerTblRcd.Name
                    layerTblRcd.IsHidden = False
                    layerTblRcd.IsLocked = False
                    layerTblRcd.IsOff = False
                    ' Commit is reached only on a match; when no record matches, the loop falls
                    ' through to Return False and the transaction ends uncommitted.
                    acTrans.Commit()
                    acTrans.Dispose()
                    Return True
                End If

            Next
            Return False
        End Using
    End Function
   
    ''' <summary>
    ''' Adds layer ime_l with colour index 111 when it is missing; an existing layer is left as it
    ''' is, and the transaction ends uncommitted. Returns True in every case, boxed as Object
    ''' because no return type is declared.
    ''' </summary>
    Public Function kreiraj_lejer(ime_l As String)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Using acDocLck As DocumentLock = acDoc.LockDocument
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim layerTbl As LayerTable
            layerTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)

            If Not layerTbl.Has(ime_l) Then
                ' The table was opened for read, so it must be upgraded to write before a record
                ' can be added.
                layerTbl.UpgradeOpen()
                Dim newRec As New LayerTableRecord
                newRec.Name = ime_l
                newRec.Color = Color.FromColorIndex(ColorMethod.ByAci, 111)

                layerTbl.Add(newRec)
                ' Registers the new record with the transaction, so it is saved on commit and
                ' discarded if the transaction aborts.
                acCurDb.TransactionManager.AddNewlyCreatedDBObject(newRec, True)
                acTrans.Commit()
            End If
        End Using
        End Using
        Return True
    End Function
    ''' <summary>
    ''' Same steps as kreiraj_lejer, but the colour index comes from ESS_BROJ_KANALA_K.
    ''' </summary>
    Public Function kreiraj_lejer1(ime_l As String)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Using acDocLck As DocumentLock = acDoc.LockDocument
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim layerTbl As LayerTable
                layerTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)

                If Not layerTbl.Has(ime_l) Then
                    layerTbl.UpgradeOpen()
                    Dim newRec As New LayerTableRecord
                    newRec.Name = ime_l
                    ' ESS_BROJ_KANALA_K is a String and is converted to a number here, so
                    ' non-numeric text throws. Channels above 255 wrap round into 1-255, e.g. 300
                    ' becomes 45.
                    If ESS_BROJ_KANALA_K <= 255 Then
                        newRec.Color = Color.FromColorIndex(ColorMethod.ByAci, ESS_BROJ_KANALA_K)
                    Else
                        Dim i As Integer
                        ' Maps larger values onto 1-255 in a cycle: 256 gives (255 Mod 255) + 1 =
                        ' 1, and 510 gives (509 Mod 255) + 1 = 255.
                        i = ((ESS_BROJ_KANALA_K - 1) Mod 255) + 1
                        newRec.Color = Color.FromColorIndex(ColorMethod.ByAci, i)

                    End If
                    layerTbl.Add(newRec)
                    acCurDb.TransactionManager.AddNewlyCreatedDBObject(newRec, True)
                    acTrans.Commit()
                End If
            End Using
        End Using
        Return True
    End Function


    Sub essgetatt_sub()

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' Two Escape characters cancel any command still running, so the next string starts at a
        ' clean prompt, and its trailing space acts as Enter. Both strings are only queued: they
        ' run after the calling code returns, so nothing here waits for the command to finish.
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("ESSGETATT" & Chr(32), True, False, False)
    End Sub
    Sub essgt_sub()

        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' Same cancel-then-queue pattern as essgetatt_sub.
        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("ESSGT" & Chr(32), True, False, False)
    End Sub
    Sub ispisterena_sub()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument

        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("ESSISPISTERENA" & Chr(32), True, False, False)
    End Sub
    Sub oknaislivnici_sub()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument

        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("ESSOKNAISLIVNICI" & Chr(32), True, False, False)
    End Sub

    Sub UPISterena_sub()
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument

        acDoc.SendStringToExecute(Chr(27) & Chr(27), True, False, False)
        acDoc.SendStringToExecute("ESSUPISTERENA" & Chr(32), True, False, False)
    End Sub

    ''' <summary>
    ''' Finds layer ime_l under a document lock and makes it shown, unlocked, thawed and on. Returns
    ''' True when the layer is found; when the name is absent it returns False and nothing is
    ''' committed.
    ''' </summary>
    Function provjera_SP_lejera(ByVal ime_l As String)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Using acDocLck As DocumentLock = acDoc.LockDocument
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim layerTbl As LayerTable
                layerTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)
                ' Iterate through the layer table looking for the requested entry
                For Each layerId As ObjectId In layerTbl
                    Dim layerTblRcd As LayerTableRecord = acTrans.GetObject(layerId, OpenMode.ForWrite)
                    ' Has guards the indexer, which cannot look up a missing name; both are
                    ' evaluated again on every pass of the loop.
                    If layerTbl.Has(ime_l) AndAlso layerId = layerTbl(ime_l) Then

                        layerTblRcd.IsHidden = False
                        layerTblRcd.IsLocked = False
                        ' The current layer is not thawed here, since a current layer cannot be
                        ' frozen; only other layers may need thawing.
                        If layerId <> acCurDb.Clayer Then
                            layerTblRcd.IsFrozen = False
                        End If

                        layerTblRcd.IsOff = False
                        acTrans.Commit()
                        acTrans.Dispose()
                        Return True
                    End If

                Next
                Return False
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Returns the display name of the colour of layer ime_l, or "0" when no such layer exists. The
    ''' loop keeps running after a match. Because the transaction is never committed, records opened
    ''' for write are left unchanged.
    ''' </summary>
    Function provjera_boje_lejera(ByVal ime_l As String)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        Dim sr As String = "0"
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim layerTbl As LayerTable
            layerTbl = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)
            ' Iterate through the layer table looking for the requested entry
            For Each layerId As ObjectId In layerTbl
                Dim layerTblRcd As LayerTableRecord = acTrans.GetObject(layerId, OpenMode.ForWrite)
                If layerTbl.Has(ime_l) AndAlso layerId = layerTbl(ime_l) Then
                    sr = layerTblRcd.Color.ColorNameForDisplay
                End If

            Next
            Return sr
        End Using
    End Function

End Module
