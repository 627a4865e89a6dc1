' Places two kinds of small marker blocks in the model space of the active drawing: a rectangle
' block ESSO_KD and a circle block ESSO_KU. Each block's definition is built the first time it is
' used and reused after that. Each insertion runs in one transaction: it finds or creates the
' definition, registers two XData application names, inserts a reference at the given point on the
' layer held in str_lejer_uzduzni, and attaches two XData sections. The first section is a
' seven-string header carrying a kind tag and the FIKSED flag, and the second is keyed by the
' caller's identifier. The Ponovo_ routines only forward to routines named without that prefix.
Imports System.Resources
Imports System.Reflection
Imports System.Math
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices

Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.Colors
Imports ESSENTIALS
Imports Teigha.GraphicsInterface
Imports System.Management
Partial Module crtanje_uzduznog_module

    ''' <summary>
    ''' Each Ponovo_ routine forwards, with no arguments and no extra work, to the routine of the
    ''' same name without the prefix, so its behaviour lives entirely in that target.
    ''' </summary>
    Sub Ponovo_spec_uzduzni()
        Call spec_uzduzni()
    End Sub
    Sub Ponovo_mic_uzduzni()
        Call mic_uzduzni()
    End Sub


    Sub Ponovo_racunanje_kota()
        Call racunanje_kota()
    End Sub
    Sub Ponovo_micanje_kota()
        Call micanje_kota()
    End Sub

    Sub Ponovo_crtaj_uzduzni()

        Call crtaj_uzduzni()

    End Sub


    ''' <summary>
    ''' Inserts one ESSO_KD reference at tocka, tags it with XData and sets its visibility from
    ''' FIKSED and kota_visible. oib_u is stored in the header and also used as an XData application
    ''' name, so it must be a name the RegAppTable accepts; repeated calls with the same oib_u reuse
    ''' that registration. Nothing is caught, so any database error propagates as an exception.
    ''' </summary>
    Function KOTA_DNA(ByVal tocka As Point3d, ByVal oib_u As String, ByVal kota_visible As Boolean, ByVal FIKSED As String)
        ' The block's lines are put on ESS_RO, so these layer calls run before the transaction
        ' opens.
        provjera_GL_lejera()
        kreiraj_lejer("ESS_RO")
        provjera_SP_lejera("ESS_RO")

        Dim acCurDb As Database

        ' Works only on the active document's database; with no document open, MdiActiveDocument
        ' is Nothing and reading its Database throws.
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        acCurDb = acDoc.Database

        Dim KOTA_DIN As Double = 1
        ' Block geometry is drawn around the origin, and each reference is first built there; its
        ' real position comes from tocka after it is appended.
        Dim BazniPont As New Point3d(0, 0, 0)

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId,
                                         OpenMode.ForRead)

            ' The definition is built only when it is absent and is reused as is afterwards, so
            ' edits to the drawing code below reach only drawings that do not yet contain ESSO_KD.
            If acBlkTbl.Has("ESSO_KD") = False Then

                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord()

                acBlkTblRec.Name = "ESSO_KD"
                acBlkTblRec.Explodable = True
                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                ' Crtanje
                Dim tocka1 As Point3d = PolarPoint(BazniPont, 1.57079633, 0)
                ' If PolarPoint steps the given distance at the given angle in radians, tocka1 is
                ' the origin (distance 0) and the corners are (-0.1,0), (0.1,0), (0.1,-0.25) and
                ' (-0.1,-0.25). That is a 0.2 by 0.25 rectangle hanging below the insertion point,
                ' with its top edge centred on it.
                Dim tocka2 As Point3d = PolarPoint(tocka1, 3.14159265, 0.1)
                Dim tocka3 As Point3d = PolarPoint(tocka2, 0, 0.2)
                Dim tocka4 As Point3d = PolarPoint(tocka3, 4.71238898, 0.25)
                Dim tocka5 As Point3d = PolarPoint(tocka4, 3.14159265, 0.2)


                ' Four separate lines close the rectangle tocka2→3→4→5→2, and each is appended to
                ' the new definition, not to model space.
                Dim acLine As Line
                acLine = New Line(tocka2, tocka3)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = "ESS_RO"
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)


                acLine = New Line(tocka3, tocka4)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = "ESS_RO"
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                acLine = New Line(tocka4, tocka5)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = "ESS_RO"
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                acLine = New Line(tocka5, tocka2)
                acLine.SetDatabaseDefaults(acCurDb)
                acLine.Layer = "ESS_RO"
                acBlkTblRec.AppendEntity(acLine)
                acTrans.AddNewlyCreatedDBObject(acLine, True)

                ' The reference is created from the ObjectId of the definition just added, which
                ' exists only after the Add above.
                Dim KOTA_DIN_POS As ObjectId = acBlkTbl(acBlkTblRec.Name)
                Dim KOTA_DIN_Pok As New BlockReference(BazniPont, KOTA_DIN_POS)


                'kreiranje regapp
                Dim RegLayTable As RegAppTable
                RegLayTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                ' XData can only be attached under an application name already in the RegAppTable,
                ' so the header's name is registered here on first use, and the table is opened
                ' for write only then.
                If RegLayTable.Has(str_lejer_uzduzni & "_P") = False Then
                    RegLayTable.UpgradeOpen()
                    Dim RegLayTableRecord As New RegAppTableRecord
                    RegLayTableRecord.Name = str_lejer_uzduzni & "_P"
                    RegLayTable.Add(RegLayTableRecord)
                    acTrans.AddNewlyCreatedDBObject(RegLayTableRecord, True)
                End If
                ' Header layout by index: 0 is the application name, 1 is oib_u, 2 is the kind tag
                ' (KD here, KU in KOTA_ULJEVA), 3 is FIKSED, and 4 to 6 are empty strings. The
                ' same layout is repeated in all four insertion branches of this file, so a change
                ' must be made in each of them.
                Dim kot_header As TypedValue() = New TypedValue(6) {}
                kot_header.SetValue(New TypedValue(1001, str_lejer_uzduzni & "_P"), 0)
                kot_header.SetValue(New TypedValue(1000, oib_u), 1)           'vrijednost oznake
                kot_header.SetValue(New TypedValue(1000, "KD"), 2)             'odreeduje koje je vrste kota
                kot_header.SetValue(New TypedValue(1000, FIKSED), 3)             'odreeduje da li je fiksirana neka kota
                kot_header.SetValue(New TypedValue(1000, ""), 4)
                kot_header.SetValue(New TypedValue(1000, ""), 5)
                kot_header.SetValue(New TypedValue(1000, ""), 6)

                Dim kot_headeri As ResultBuffer = New ResultBuffer(kot_header)


                Dim acBlkTblRec2 As BlockTableRecord
                acBlkTblRec2 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                 OpenMode.ForWrite)

                ' The reference is appended to model space and handed to the transaction before
                ' any XData is set, so it is database-resident when its XData is assigned.
                acBlkTblRec2.AppendEntity(KOTA_DIN_Pok)
                KOTA_DIN_Pok.Rotation = 0
                KOTA_DIN_Pok.Position = tocka

                ' The reference sits on the str_lejer_uzduzni layer, while the geometry inside the
                ' definition stays on ESS_RO.
                KOTA_DIN_Pok.Layer = str_lejer_uzduzni
                acTrans.AddNewlyCreatedDBObject(KOTA_DIN_Pok, True)
                KOTA_DIN_Pok.XData = kot_headeri


                ' The second XData section is keyed by oib_u itself and holds oib_u again as its
                ' only string.
                Dim idbuf As String = oib_u
                Dim acRegAppTbl2 As RegAppTable
                acRegAppTbl2 = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                If acRegAppTbl2.Has(idbuf) = False Then
                    acRegAppTbl2.UpgradeOpen()
                    Dim acRegAppTblRec2 As New RegAppTableRecord
                    acRegAppTblRec2.Name = idbuf
                    acRegAppTbl2.Add(acRegAppTblRec2)
                    acTrans.AddNewlyCreatedDBObject(acRegAppTblRec2, True)
                End If
                Dim colParam2(1) As TypedValue
                colParam2.SetValue(New TypedValue(1001, idbuf), 0)
                colParam2.SetValue(New TypedValue(1000, idbuf), 1)
                Dim rbIDBuffer As New ResultBuffer(colParam2)

                ' Assigning XData replaces only the sections of the applications named in the
                ' buffer, so the header set earlier stays on the entity alongside this section.
                KOTA_DIN_Pok.XData = rbIDBuffer
                KOTA_DIN_Pok.Visible = True
                ' FIXEDFIRST or FIXEDLAST always hides the reference. An empty FIKSED hides it
                ' only when kota_visible is False, and any other FIKSED value leaves it visible
                ' whatever kota_visible says; for example, FIKSED="" with kota_visible=True stays
                ' visible.
                If FIKSED = "FIXEDFIRST" Or FIKSED = "FIXEDLAST" Then KOTA_DIN_Pok.Visible = False
                If FIKSED = "" And kota_visible = False Then KOTA_DIN_Pok.Visible = False

                RegLayTable.Dispose()

                ' Committing makes the definition, the registrations and the reference permanent
                ' together. An exception before this line leaves none of them, because the Using
                ' disposes the uncommitted transaction.
                acTrans.Commit()
                acTrans.Dispose()
            Else

                ' stara verzija ne moze mijenjat velicinu i ostalo.
                Dim KOTA_DIN_POS As ObjectId = acBlkTbl("ESSO_KD")
                ' Runs the same insertion against the existing definition. The header, the second
                ' XData section and the visibility rules must stay identical to the first branch.
                Dim KOTA_DIN_Pok As New BlockReference(BazniPont, KOTA_DIN_POS)

                Dim RegLayTable As RegAppTable
                RegLayTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                If RegLayTable.Has(str_lejer_uzduzni & "_P") = False Then
                    RegLayTable.UpgradeOpen()
                    Dim RegLayTableRecord As New RegAppTableRecord
                    RegLayTableRecord.Name = str_lejer_uzduzni & "_P"
                    RegLayTable.Add(RegLayTableRecord)
                    acTrans.AddNewlyCreatedDBObject(RegLayTableRecord, True)
                End If
                Dim kot_header As TypedValue() = New TypedValue(6) {}
                kot_header.SetValue(New TypedValue(1001, str_lejer_uzduzni & "_P"), 0)
                kot_header.SetValue(New TypedValue(1000, oib_u), 1)           'vrijednost oznake
                kot_header.SetValue(New TypedValue(1000, "KD"), 2)             'odreeduje koje je vrste kota
                kot_header.SetValue(New TypedValue(1000, FIKSED), 3)             'odreeduje da li je fiksirana neka kota
                kot_header.SetValue(New TypedValue(1000, ""), 4)
                kot_header.SetValue(New TypedValue(1000, ""), 5)
                kot_header.SetValue(New TypedValue(1000, ""), 6)

                Dim kot_headeri As ResultBuffer = New ResultBuffer(kot_header)

                Dim acBlkTblRec2 As BlockTableRecord
                acBlkTblRec2 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                 OpenMode.ForWrite)
                acBlkTblRec2.AppendEntity(KOTA_DIN_Pok)
                KOTA_DIN_Pok.Rotation = 0
                KOTA_DIN_Pok.Position = tocka

                KOTA_DIN_Pok.Layer = str_lejer_uzduzni
                acTrans.AddNewlyCreatedDBObject(KOTA_DIN_Pok, True)
                KOTA_DIN_Pok.XData = kot_headeri

                Dim idbuf As String = oib_u
                Dim acRegAppTbl2 As RegAppTable
                acRegAppTbl2 = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                If acRegAppTbl2.Has(idbuf) = False Then
                    acRegAppTbl2.UpgradeOpen()
                    Dim acRegAppTblRec2 As New RegAppTableRecord
                    acRegAppTblRec2.Name = idbuf
                    acRegAppTbl2.Add(acRegAppTblRec2)
                    acTrans.AddNewlyCreatedDBObject(acRegAppTblRec2, True)
                End If

                Dim colParam2(1) As TypedValue
                colParam2.SetValue(New TypedValue(1001, idbuf), 0)
                colParam2.SetValue(New TypedValue(1000, idbuf), 1)
                Dim rbIDBuffer As New ResultBuffer(colParam2)

                KOTA_DIN_Pok.XData = rbIDBuffer

                KOTA_DIN_Pok.Visible = True
                If FIKSED = "FIXEDFIRST" Or FIKSED = "FIXEDLAST" Then KOTA_DIN_Pok.Visible = False
                If FIKSED = "" And kota_visible = False Then KOTA_DIN_Pok.Visible = False
                RegLayTable.Dispose()

                acTrans.Commit()
                acTrans.Dispose()
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Follows the same flow as KOTA_DNA but uses the ESSO_KU circle block and the kind tag KU.
    ''' FIKSED is stored in the header, but unlike in KOTA_DNA neither it nor kota_visible affects
    ''' visibility.
    ''' </summary>
    Function KOTA_ULJEVA(ByVal tocka As Point3d, ByVal oib_u As String, ByVal kota_visible As Boolean, ByVal FIKSED As String)
        provjera_GL_lejera()
        kreiraj_lejer("ESS_RO")
        provjera_SP_lejera("ESS_RO")
        Dim acCurDb As Database
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        acCurDb = acDoc.Database

        Dim KOTA_DIN As Double = 1
        Dim BazniPont As New Point3d(0, 0, 0)

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim acBlkTbl As BlockTable

            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId,
                                         OpenMode.ForRead)


            If acBlkTbl.Has("ESSO_KU") = False Then

                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord()

                acBlkTblRec.Name = "ESSO_KU"
                acBlkTblRec.Explodable = True
                acBlkTbl.Add(acBlkTblRec)
                acTrans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                ' Crtanje
                Dim acCircle As New Circle

                ' The block is a single circle of radius 0.06 centred on the insertion point. Its
                ' colour index 5 is set on the entity itself rather than taken from its layer.
                acCircle.SetDatabaseDefaults(acCurDb)
                acCircle.Center = BazniPont
                acCircle.Radius = 0.06

                acCircle.Layer = "ESS_RO"
                acCircle.ColorIndex = 5
                acBlkTblRec.AppendEntity(acCircle)
                acTrans.AddNewlyCreatedDBObject(acCircle, True)


                Dim ElePos As ObjectId = acBlkTbl(acBlkTblRec.Name)
                Dim EleLevel As New BlockReference(BazniPont, ElePos)


                'kreiranje regapp
                Dim RegLayTable As RegAppTable
                RegLayTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                If RegLayTable.Has(str_lejer_uzduzni & "_P") = False Then
                    RegLayTable.UpgradeOpen()
                    Dim RegLayTableRecord As New RegAppTableRecord
                    RegLayTableRecord.Name = str_lejer_uzduzni & "_P"
                    RegLayTable.Add(RegLayTableRecord)
                    acTrans.AddNewlyCreatedDBObject(RegLayTableRecord, True)
                End If
                Dim kot_header As TypedValue() = New TypedValue(6) {}

                kot_header.SetValue(New TypedValue(1001, str_lejer_uzduzni & "_P"), 0)
                kot_header.SetValue(New TypedValue(1000, oib_u), 1)           'vrijednost oznake
                ' KU is the only header value that separates these references from the KD ones
                ' under the shared header application name.
                kot_header.SetValue(New TypedValue(1000, "KU"), 2)             'odreeduje koje je vrste kota
                kot_header.SetValue(New TypedValue(1000, FIKSED), 3)             'odreeduje da li je fiksirana neka kota
                kot_header.SetValue(New TypedValue(1000, ""), 4)
                kot_header.SetValue(New TypedValue(1000, ""), 5)
                kot_header.SetValue(New TypedValue(1000, ""), 6)

                Dim kot_headeri As ResultBuffer = New ResultBuffer(kot_header)

                Dim acBlkTblRec2 As BlockTableRecord
                acBlkTblRec2 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                 OpenMode.ForWrite)
                acBlkTblRec2.AppendEntity(EleLevel)
                EleLevel.Rotation = 0
                EleLevel.Position = tocka

                EleLevel.Layer = str_lejer_uzduzni
                acTrans.AddNewlyCreatedDBObject(EleLevel, True)
                EleLevel.XData = kot_headeri


                Dim idbuf As String = oib_u
                Dim acRegAppTbl2 As RegAppTable
                acRegAppTbl2 = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                If acRegAppTbl2.Has(idbuf) = False Then
                    acRegAppTbl2.UpgradeOpen()
                    Dim acRegAppTblRec2 As New RegAppTableRecord
                    acRegAppTblRec2.Name = idbuf
                    acRegAppTbl2.Add(acRegAppTblRec2)
                    acTrans.AddNewlyCreatedDBObject(acRegAppTblRec2, True)
                End If

                Dim colParam2(1) As TypedValue
                colParam2.SetValue(New TypedValue(1001, idbuf), 0)
                colParam2.SetValue(New TypedValue(1000, idbuf), 1)
                Dim rbIDBuffer As New ResultBuffer(colParam2)

                EleLevel.XData = rbIDBuffer
                ' The reference is left visible in both branches, regardless of FIKSED and
                ' kota_visible.
                EleLevel.Visible = True

                RegLayTable.Dispose()

                acTrans.Commit()
                acTrans.Dispose()
            Else

                ' stara verzija ne moze mijenjat velicinu i ostalo.
                Dim KOTA_DIN_POS As ObjectId = acBlkTbl("ESSO_KU")
                ' Reuses the existing ESSO_KU definition; the rest mirrors the first branch and
                ' must be changed along with it.
                Dim KOTA_DIN_Pok As New BlockReference(BazniPont, KOTA_DIN_POS)

                Dim RegLayTable As RegAppTable
                RegLayTable = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                If RegLayTable.Has(str_lejer_uzduzni & "_P") = False Then
                    RegLayTable.UpgradeOpen()
                    Dim RegLayTableRecord As New RegAppTableRecord
                    RegLayTableRecord.Name = str_lejer_uzduzni & "_P"
                    RegLayTable.Add(RegLayTableRecord)
                    acTrans.AddNewlyCreatedDBObject(RegLayTableRecord, True)
                End If
                Dim kot_header As TypedValue() = New TypedValue(6) {}
                kot_header.SetValue(New TypedValue(1001, str_lejer_uzduzni & "_P"), 0)
                kot_header.SetValue(New TypedValue(1000, oib_u), 1)           'vrijednost oznake
                kot_header.SetValue(New TypedValue(1000, "KU"), 2)             'odreeduje koje je vrste kota
                kot_header.SetValue(New TypedValue(1000, FIKSED), 3)             'odreeduje da li je fiksirana neka kota
                kot_header.SetValue(New TypedValue(1000, ""), 4)
                kot_header.SetValue(New TypedValue(1000, ""), 5)
                kot_header.SetValue(New TypedValue(1000, ""), 6)

                Dim kot_headeri As ResultBuffer = New ResultBuffer(kot_header)

                Dim acBlkTblRec2 As BlockTableRecord
                acBlkTblRec2 = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                 OpenMode.ForWrite)
                acBlkTblRec2.AppendEntity(KOTA_DIN_Pok)
                KOTA_DIN_Pok.Rotation = 0
                KOTA_DIN_Pok.Position = tocka

                KOTA_DIN_Pok.Layer = str_lejer_uzduzni
                acTrans.AddNewlyCreatedDBObject(KOTA_DIN_Pok, True)
                KOTA_DIN_Pok.XData = kot_headeri

                Dim idbuf As String = oib_u
                Dim acRegAppTbl2 As RegAppTable
                acRegAppTbl2 = acTrans.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead)
                If acRegAppTbl2.Has(idbuf) = False Then
                    acRegAppTbl2.UpgradeOpen()
                    Dim acRegAppTblRec2 As New RegAppTableRecord
                    acRegAppTblRec2.Name = idbuf
                    acRegAppTbl2.Add(acRegAppTblRec2)
                    acTrans.AddNewlyCreatedDBObject(acRegAppTblRec2, True)
                End If

                Dim colParam2(1) As TypedValue
                colParam2.SetValue(New TypedValue(1001, idbuf), 0)
                colParam2.SetValue(New TypedValue(1000, idbuf), 1)
                Dim rbIDBuffer As New ResultBuffer(colParam2)

                KOTA_DIN_Pok.XData = rbIDBuffer

                KOTA_DIN_Pok.Visible = True
                RegLayTable.Dispose()

                acTrans.Commit()
                acTrans.Dispose()
            End If
        End Using

        ' Returns True on completion, as KOTA_DNA does; failures surface only as exceptions.
        Return True
    End Function

End Module
