Option Strict Off
Imports Teigha.DatabaseServices
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry

Imports System.Math

Imports System.Management

Partial Module crtanje_uzduznog_module

    '###############################################################################################################################################  
    '#################################   KOTA IZLJEVA unutarnjeg tla (GEODEZIJA)############################### 26. 08. 2012. novi tip zapisa i kota (e)
    Public Function KOTA_IZLJEVA(ByVal tocka As Point3d, ByVal oib_u As String, ByVal kota_visible As Boolean, ByVal FIKSED As String)
        ' FIKSED = FIXEDFIRST   za prvi blok koji je fiksiran
        ' FIKSED = FIXEDLAST    za zadnji blok koji je fiksiran
        ' FIKSED = "" ili sve ostalo    za nefiksirane 

        'KODIRANJE
        'KOTA zemlje     = KT
        'ENERGETSKA KOTA = EK
        'KOTA DNA        = KD 
        'KOTA VODE       = KV
        'KOTA IZLJEVA    = KI  

        Call provjera_GL_lejera()
        ' Places one outflow-level marker at tocka as a reference to block ESSO_KI and tags it
        ' with two xdata groups. The layer checks run before the transaction opens, because the
        ' layers ESS_RO and str_lejer_uzduzni must exist when Layer is set below.
        Call kreiraj_lejer("ESS_RO")
        Call provjera_SP_lejera("ESS_RO")

        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument   ' Dohvati aktivni dokument
        Dim db As Database = doc.Database   ' Trenutna baza crteža

        Dim skala_visina_slova As Double = 1  ' za papirnu verziju je ova veličina jednaka mjerilu

        Dim offset_tacke_NA_pl As Point3d = New Point3d(0, 0, 0) ' postavi tačku za umetane bloka vodostaj na nulu

        Dim Trans As Transaction
        ' Everything below is one transaction. If any step throws, the transaction is disposed
        ' without Commit, so the new block definition, application names and reference are all
        ' dropped together.
        Trans = db.TransactionManager.StartTransaction

        Try
            Dim blkrecid As ObjectId
            Dim acBlkTbl As BlockTable
            acBlkTbl = Trans.GetObject(db.BlockTableId, OpenMode.ForRead)
            ''''########################################
            ''''##################### KREIRANJE TOČKE
            ''''########################################

            If Not acBlkTbl.Has("ESSO_KI") Then
                ' The block table was opened ForRead, so it must be upgraded before Add. The
                ' definition is built only the first time in a drawing; later calls take the Else
                ' branch and reuse it, so edits to the geometry here never reach drawings that
                ' already hold ESSO_KI.
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord
                acBlkTblRec.Name = "ESSO_KI"
                acBlkTblRec.Explodable = True
                acBlkTbl.Add(acBlkTblRec)
                Trans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                '''''''''''''''''''''''''''''''''''''''''''''''' crta se kat tocke
                Dim acCirc As Circle = New Circle
                acCirc.SetDatabaseDefaults(db)
                acCirc.Center = offset_tacke_NA_pl
                ' A red circle (colour index 1) of radius 0.04 drawing units, centred on the block
                ' base point.
                acCirc.Radius = 0.04
                acCirc.Layer = "ESS_RO"     ' crtež se prebacuje u layer robe (privremeni layer)
                acCirc.ColorIndex = 1
                acBlkTblRec.AppendEntity(acCirc)
                Trans.AddNewlyCreatedDBObject(acCirc, True)

                '''''''''''''''''''''''''''''''''''''''''''''''' kreira se atributivni blok kao grafaka repr.
                blkrecid = acBlkTbl(acBlkTblRec.Name)
                ' The reference is built at (0,0) and moved to tocka once it is in model space.
                Dim acBlkRef As New BlockReference(offset_tacke_NA_pl, blkrecid)

                ''''########################################
                ''''########################  xDATA  BLOKA
                ''''########################################

                Dim regAppTbl_d As RegAppTable
                regAppTbl_d = Trans.GetObject(db.RegAppTableId, OpenMode.ForRead)

                'KOD ZA REGISTRACIJU ŠIFRE OBJEKTA na root FOLDERU PROJEKTA
                If Not regAppTbl_d.Has(str_lejer_uzduzni & "_P") Then
                    ' An application name must be registered in the RegAppTable before xdata under
                    ' that name is assigned, otherwise the XData assignment fails.
                    regAppTbl_d.UpgradeOpen()
                    Dim regAppTblRec_d As New RegAppTableRecord
                    regAppTblRec_d.Name = str_lejer_uzduzni & "_P"   ' KOD PODSTAVNOG BLOKA - doziva se preko ovog koda kao sifra objekta za crtanje
                    regAppTbl_d.Add(regAppTblRec_d)
                    Trans.AddNewlyCreatedDBObject(regAppTblRec_d, True)
                End If
                'KOD - u petlji se upisuju podaci u blok tj. njegov atributivni dio
                Dim rbAttribut_d(6) As TypedValue
                ' Seven slots, 0 to 6, in a fixed order: application name, identifier, marker
                ' kind, FIKSED flag, then three empty strings. Keep both the order and the count
                ' if anything reads these values by position.
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, str_lejer_uzduzni & "_P"), 0)         'ime podstavnog bloka 
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_u), 1)                           'jedinstveni indentifikacijski broj - treba biti upisan !!!! - radi praćenja promjene na vodostaju
                ' Here slot 2 holds "KN", and KOTA_TERENA writes "KT" there. In this record, slot
                ' 2 is the only field that tells the two marker kinds apart.
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KN"), 2)                            ' kota izlijeva - unutarnjeg tla ili mora             
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, FIKSED), 3)                               ' fiksirana kota - kod modifikacije vraća vertikalne linije kota
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4)
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)

                Dim rb_d As New ResultBuffer(rbAttribut_d)

                '''''''''''''''''''''''''''''''''''''''''''''''' U MODEL SPACE upisuje se kreirani blok 
                Dim acBlkTblRec_d As BlockTableRecord
                acBlkTblRec_d = Trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                acBlkTblRec_d.AppendEntity(acBlkRef)
                acBlkRef.Rotation = 0
                acBlkRef.Position = tocka

                acBlkRef.Layer = str_lejer_uzduzni      ' upisuje se u željeni lejer crteža
                Trans.AddNewlyCreatedDBObject(acBlkRef, True)
                ' Xdata is assigned only after the reference has been appended to model space and
                ' added to the transaction.
                acBlkRef.XData = rb_d

                ''''########################################
                ''''####################### DODAVANJE XDATE
                ''''########################################

                Dim sifra_objekta_u As String = oib_u     ' se dodaje šifra objekta
                Dim regAppTbl_u As RegAppTable
                regAppTbl_u = Trans.GetObject(db.RegAppTableId, OpenMode.ForRead)

                ' oib_u becomes an application name of its own, so it must be a valid symbol-table
                ' name. If Add rejects it, the whole transaction is discarded.
                If Not regAppTbl_u.Has(sifra_objekta_u) Then    'poziva se prvi put registracija (dodavanja) šifre objekta na root folderu
                    regAppTbl_u.UpgradeOpen()
                    Dim regAppTblRec_u As New RegAppTableRecord
                    regAppTblRec_u.Name = sifra_objekta_u
                    regAppTbl_u.Add(regAppTblRec_u)
                    Trans.AddNewlyCreatedDBObject(regAppTblRec_u, True)
                End If

                Dim rbXdata_u(1) As TypedValue                                      ' xdata koja se ažurira na vec postavljeni blok - SADRŽI SAMO JEDINSTVENI IDENTIFIKACIJSKI BROJ
                rbXdata_u.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, sifra_objekta_u), 0)
                rbXdata_u.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_objekta_u), 1)
                Dim rb_u As New ResultBuffer(rbXdata_u)                             'nova verzija zapisa xdate
                ' Assigning XData replaces only the group of the application named in the buffer,
                ' so the str_lejer_uzduzni & "_P" group written above stays. The reference ends up
                ' with both groups, and this one holds just oib_u.
                acBlkRef.XData = rb_u

                ' kota_visible is not read in this function, so an outflow marker is always
                ' visible, whatever FIKSED says.
                acBlkRef.Visible = True
                regAppTbl_d.Dispose()
                ' The Dispose right after Commit and the one in Finally both run on success; only
                ' the Finally one runs when a step throws.
                Trans.Commit()
                Trans.Dispose()
            Else
                ''''########################################
                ''''################################################ blok na crtež
                ''''########################################

                Dim vodostaj_blk As String = "ESSO_KI"
                ' This branch repeats the steps above against the existing ESSO_KI definition. Any
                ' change to the xdata layout or placement must be made in both branches.
                blkrecid = acBlkTbl(vodostaj_blk)
                Dim acBlkRef As New BlockReference(offset_tacke_NA_pl, blkrecid)
                ''''########################################
                ''''########################  xDATA  BLOKA
                ''''########################################

                Dim regAppTbl_d As RegAppTable
                regAppTbl_d = Trans.GetObject(db.RegAppTableId, OpenMode.ForRead)

                If Not regAppTbl_d.Has(str_lejer_uzduzni & "_P") Then
                    regAppTbl_d.UpgradeOpen()
                    Dim regAppTblRec_d As New RegAppTableRecord
                    regAppTblRec_d.Name = str_lejer_uzduzni & "_P"   ' KOD PODSTAVNOG BLOKA - doziva se preko ovog koda kao sifra objekta za crtanje
                    regAppTbl_d.Add(regAppTblRec_d)
                    Trans.AddNewlyCreatedDBObject(regAppTblRec_d, True)
                End If
                'KOD - u petlji se upisuju podaci u blok tj. njegov atributivni dio
                Dim rbAttribut_d(6) As TypedValue
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, str_lejer_uzduzni & "_P"), 0)         'ime podstavnog bloka
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_u), 1)                            'jedinstveni indentifikacijski broj - treba biti upisan !!!! - radi praćenja promjene na vodostaju
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KN"), 2)                             ' kota izlijeva - unutarnjeg tla ili mora                   
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, FIKSED), 3)                               ' fiksirana kota - kod modifikacije vraća vertikalne linije kota
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4)
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)

                Dim rb_d As New ResultBuffer(rbAttribut_d)

                '''''''''''''''''''''''''''''''''''''''''''''''' U MODEL SPACE upisuje se kreirani blok 
                Dim acBlkTblRec_d As BlockTableRecord
                acBlkTblRec_d = Trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                acBlkTblRec_d.AppendEntity(acBlkRef)
                acBlkRef.Rotation = 0
                acBlkRef.Position = tocka

                acBlkRef.Layer = str_lejer_uzduzni      ' upisuje se u željeni lejer crteža
                Trans.AddNewlyCreatedDBObject(acBlkRef, True)
                acBlkRef.XData = rb_d

                ''''########################################
                ''''####################### DODAVANJE XDATE
                ''''########################################

                Dim sifra_objekta_u As String = oib_u     ' se dodaje šifra objekta
                Dim regAppTbl_u As RegAppTable
                regAppTbl_u = Trans.GetObject(db.RegAppTableId, OpenMode.ForRead)

                If Not regAppTbl_u.Has(sifra_objekta_u) Then    'poziva se prvi put registracija (dodavanja) šifre objekta na root folderu
                    regAppTbl_u.UpgradeOpen()
                    Dim regAppTblRec_u As New RegAppTableRecord
                    regAppTblRec_u.Name = sifra_objekta_u
                    regAppTbl_u.Add(regAppTblRec_u)
                    Trans.AddNewlyCreatedDBObject(regAppTblRec_u, True)
                End If

                Dim rbXdata_u(1) As TypedValue                                      ' xdata koja se ažurira na vec postavljeni blok - SADRŽI SAMO JEDINSTVENI IDENTIFIKACIJSKI BROJ
                rbXdata_u.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, sifra_objekta_u), 0)
                rbXdata_u.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_objekta_u), 1)
                Dim rb_u As New ResultBuffer(rbXdata_u)                             'nova verzija zapisa xdate
                acBlkRef.XData = rb_u


                acBlkRef.Visible = True
                regAppTbl_d.Dispose()
                Trans.Commit()
                Trans.Dispose()
            End If
        Finally
            ' Reached on success and on failure. On failure this disposes the uncommitted
            ' transaction, which rolls its changes back.
            If Not Trans Is Nothing Then
                Trans.Dispose()
            End If
        End Try

        ' Under Option Strict Off the function returns Object, and this is its only return, so
        ' callers always get True.
        Return True

    End Function ' KOTA_IZLJEVA

    '###############################################################################################################################################  
    '#################################   KOTA TERENA (GEODEZIJA)############################### 25. 08. 2012. poboljšani algoritam za kotu terena
    Public Function KOTA_TERENA(ByVal tocka As Point3d, ByVal oib_u As String, ByVal kota_visible As Boolean, ByVal FIKSED As String)
        ' FIKSED = FIXEDFIRST   za prvi blok koji je fiksiran
        ' FIKSED = FIXEDLAST    za zadnji blok koji je fiksiran
        ' FIKSED = "" ili sve ostalo    za nefiksirane 

        'KODIRANJE
        'KOTA zemlje     = KT
        'ENERGETSKA KOTA = EK
        'KOTA DNA        = KD 
        'KOTA VODE       = KV
        'KOTA IZLJEVA    = KI   

        Call provjera_GL_lejera()
        ' Places one ground-level marker at tocka as a reference to block ESSO_KT. It uses the
        ' same two xdata groups as KOTA_IZLJEVA and can hide the marker. The layers ESS_RO and
        ' str_lejer_uzduzni must exist before Layer is set below.
        Call kreiraj_lejer("ESS_RO")
        Call provjera_SP_lejera("ESS_RO")

        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument   ' Dohvati aktivni dokument
        Dim db As Database = doc.Database   ' Trenutna baza crteža

        Dim skala_visina_slova As Double = 1  ' za papirnu verziju je ova veličina jednaka mjerilu

        Dim offset_tacke_NA_pl As Point3d = New Point3d(0, 0, 0) ' postavi tačku za umetane bloka vodostaj na nulu

        Dim Trans As Transaction
        Trans = db.TransactionManager.StartTransaction

        Try
            Dim blkrecid As ObjectId
            Dim acBlkTbl As BlockTable
            acBlkTbl = Trans.GetObject(db.BlockTableId, OpenMode.ForRead)
            ''''########################################
            ''''##################### KREIRANJE TROKUTA
            ''''########################################

            If Not acBlkTbl.Has("ESSO_KT") Then
                ' The definition is built once per drawing. Later calls reuse it, so changing
                ' these points affects only drawings where ESSO_KT does not exist yet.
                acBlkTbl.UpgradeOpen()
                Dim acBlkTblRec As New BlockTableRecord
                acBlkTblRec.Name = "ESSO_KT"
                acBlkTblRec.Explodable = True
                acBlkTbl.Add(acBlkTblRec)
                Trans.AddNewlyCreatedDBObject(acBlkTblRec, True)

                '''''''''''''''''''''''''''''''''''''''''''''''' crta se trokut
                Dim plt_tocka_1 As Point3d = PolarPoint(offset_tacke_NA_pl, 1.57079633, 0)
                ' The angles are π/2, π and 3π/2 radians. Read as (angle, distance) offsets, the
                ' points are (0,0), (-0.1,0), (0.1,0), (0.1,-0.15) and (-0.1,-0.15).
                Dim plt_tocka_2 As Point3d = PolarPoint(plt_tocka_1, 3.14159265, 0.1)
                Dim plt_tocka_3 As Point3d = PolarPoint(plt_tocka_2, 0, 0.2)
                Dim plt_tocka_4 As Point3d = PolarPoint(plt_tocka_3, 4.71238898, 0.15)
                Dim plt_tocka_5 As Point3d = PolarPoint(plt_tocka_4, 3.14159265, 0.2)

                ' The four lines join points 2-3-4-5-2 into a closed outline. Read as above, that
                ' is 0.2 wide and 0.15 deep, hanging below the insertion point. Point 1 only
                ' serves as the start for point 2.
                Dim acLine As Line = New Line(plt_tocka_2, plt_tocka_3)
                acLine.SetDatabaseDefaults(db)
                acLine.Layer = "ESS_RO"
                acBlkTblRec.AppendEntity(acLine)
                Trans.AddNewlyCreatedDBObject(acLine, True)
                acLine = New Line(plt_tocka_3, plt_tocka_4)
                acLine.SetDatabaseDefaults(db)
                acLine.Layer = "ESS_RO"
                acBlkTblRec.AppendEntity(acLine)
                Trans.AddNewlyCreatedDBObject(acLine, True)
                acLine = New Line(plt_tocka_4, plt_tocka_5)
                acLine.SetDatabaseDefaults(db)
                acLine.Layer = "ESS_RO"
                acBlkTblRec.AppendEntity(acLine)
                Trans.AddNewlyCreatedDBObject(acLine, True)
                acLine = New Line(plt_tocka_5, plt_tocka_2)
                acLine.SetDatabaseDefaults(db)
                acLine.Layer = "ESS_RO"
                acBlkTblRec.AppendEntity(acLine)
                Trans.AddNewlyCreatedDBObject(acLine, True)

                '''''''''''''''''''''''''''''''''''''''''''''''' kreira se atributivni blok kao grafaka repr.
                blkrecid = acBlkTbl(acBlkTblRec.Name)
                Dim acBlkRef As New BlockReference(offset_tacke_NA_pl, blkrecid)

                ''''########################################
                ''''########################  xDATA  BLOKA
                ''''########################################

                Dim regAppTbl_d As RegAppTable
                regAppTbl_d = Trans.GetObject(db.RegAppTableId, OpenMode.ForRead)

                'KOD ZA REGISTRACIJU ŠIFRE OBJEKTA na root FOLDERU PROJEKTA
                If Not regAppTbl_d.Has(str_lejer_uzduzni & "_P") Then
                    regAppTbl_d.UpgradeOpen()
                    Dim regAppTblRec_d As New RegAppTableRecord
                    regAppTblRec_d.Name = str_lejer_uzduzni & "_P"   ' KOD PODSTAVNOG BLOKA - doziva se preko ovog koda kao sifra objekta za crtanje
                    regAppTbl_d.Add(regAppTblRec_d)
                    Trans.AddNewlyCreatedDBObject(regAppTblRec_d, True)
                End If
                'KOD - u petlji se upisuju podaci u blok tj. njegov atributivni dio
                Dim rbAttribut_d(6) As TypedValue
                ' The slot order and count are the same as in KOTA_IZLJEVA; keep them equal in all
                ' four builders.
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, str_lejer_uzduzni & "_P"), 0)         'ime podstavnog bloka
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_u), 1)                            'jedinstveni indentifikacijski broj - treba biti upisan !!!! - radi praćenja promjene na vodostaju
                ' "KT" in slot 2 marks a ground-level marker.
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KT"), 2)                            ' kota terena - zemlje
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, FIKSED), 3)                               ' fiksirana kota - kod modifikacije vraća vertikalne linije kota
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4)
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)

                Dim rb_d As New ResultBuffer(rbAttribut_d)

                '''''''''''''''''''''''''''''''''''''''''''''''' U MODEL SPACE upisuje se kreirani blok 
                Dim acBlkTblRec_d As BlockTableRecord
                acBlkTblRec_d = Trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                acBlkTblRec_d.AppendEntity(acBlkRef)
                acBlkRef.Rotation = 0
                acBlkRef.Position = tocka

                acBlkRef.Layer = str_lejer_uzduzni      ' upisuje se u željeni lejer crteža
                Trans.AddNewlyCreatedDBObject(acBlkRef, True)
                ' This group is kept when the oib_u group is assigned below, because each XData
                ' assignment replaces only the group of its own application name.
                acBlkRef.XData = rb_d

                ''''########################################
                ''''####################### DODAVANJE XDATE
                ''''########################################

                Dim sifra_objekta_u As String = oib_u     ' se dodaje šifra objekta
                Dim regAppTbl_u As RegAppTable
                regAppTbl_u = Trans.GetObject(db.RegAppTableId, OpenMode.ForRead)

                If Not regAppTbl_u.Has(sifra_objekta_u) Then    'poziva se prvi put registracija (dodavanja) šifre objekta na root folderu
                    regAppTbl_u.UpgradeOpen()
                    Dim regAppTblRec_u As New RegAppTableRecord
                    regAppTblRec_u.Name = sifra_objekta_u
                    regAppTbl_u.Add(regAppTblRec_u)
                    Trans.AddNewlyCreatedDBObject(regAppTblRec_u, True)
                End If

                Dim rbXdata_u(1) As TypedValue                                      ' xdata koja se ažurira na vec postavljeni blok - SADRŽI SAMO JEDINSTVENI IDENTIFIKACIJSKI BROJ
                rbXdata_u.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, sifra_objekta_u), 0)
                rbXdata_u.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_objekta_u), 1)
                Dim rb_u As New ResultBuffer(rbXdata_u)                             'nova verzija zapisa xdate
                acBlkRef.XData = rb_u

                acBlkRef.Visible = True

                ' Visibility rules: a FIKSED of exactly "FIXEDFIRST" or "FIXEDLAST" always hides
                ' the marker, and an empty FIKSED hides it when kota_visible is False. Any other
                ' FIKSED value leaves the marker visible and ignores kota_visible. The comparisons
                ' are case-sensitive, so "fixedfirst" counts as an other value.
                If FIKSED = "FIXEDFIRST" Or FIKSED = "FIXEDLAST" Then acBlkRef.Visible = False
                If FIKSED = "" And kota_visible = False Then acBlkRef.Visible = False


                regAppTbl_d.Dispose()
                Trans.Commit()
                Trans.Dispose()
            Else
                ''''########################################
                ''''################################################ blok na crtež
                ''''########################################

                Dim vodostaj_blk As String = "ESSO_KT"
                ' This branch repeats the steps above against the existing ESSO_KT definition.
                ' Keep the xdata, placement and visibility rules in step with the first branch.
                blkrecid = acBlkTbl(vodostaj_blk)
                Dim acBlkRef As New BlockReference(offset_tacke_NA_pl, blkrecid)
                ''''########################################
                ''''########################  xDATA  BLOKA
                ''''########################################

                Dim regAppTbl_d As RegAppTable
                regAppTbl_d = Trans.GetObject(db.RegAppTableId, OpenMode.ForRead)

                If Not regAppTbl_d.Has(str_lejer_uzduzni & "_P") Then
                    regAppTbl_d.UpgradeOpen()
                    Dim regAppTblRec_d As New RegAppTableRecord
                    regAppTblRec_d.Name = str_lejer_uzduzni & "_P"   ' KOD PODSTAVNOG BLOKA - doziva se preko ovog koda kao sifra objekta za crtanje
                    regAppTbl_d.Add(regAppTblRec_d)
                    Trans.AddNewlyCreatedDBObject(regAppTblRec_d, True)
                End If
                'KOD - u petlji se upisuju podaci u blok tj. njegov atributivni dio
                Dim rbAttribut_d(6) As TypedValue
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, str_lejer_uzduzni & "_P"), 0)         'ime podstavnog bloka
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, oib_u), 1)                            'jedinstveni indentifikacijski broj - treba biti upisan !!!! - radi praćenja promjene na vodostaju
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "KT"), 2)                              ' kota terena - unutarnjeg tla 
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, FIKSED), 3)                               ' fiksirana kota - kod modifikacije vraća vertikalne linije kota
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 4)
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 5)
                rbAttribut_d.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, ""), 6)

                Dim rb_d As New ResultBuffer(rbAttribut_d)

                '''''''''''''''''''''''''''''''''''''''''''''''' U MODEL SPACE upisuje se kreirani blok 
                Dim acBlkTblRec_d As BlockTableRecord
                acBlkTblRec_d = Trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                acBlkTblRec_d.AppendEntity(acBlkRef)
                acBlkRef.Rotation = 0
                acBlkRef.Position = tocka

                acBlkRef.Layer = str_lejer_uzduzni      ' upisuje se u željeni lejer crteža
                Trans.AddNewlyCreatedDBObject(acBlkRef, True)
                acBlkRef.XData = rb_d

                ''''########################################
                ''''####################### DODAVANJE XDATE
                ''''########################################

                Dim sifra_objekta_u As String = oib_u     ' se dodaje šifra objekta
                Dim regAppTbl_u As RegAppTable
                regAppTbl_u = Trans.GetObject(db.RegAppTableId, OpenMode.ForRead)

                If Not regAppTbl_u.Has(sifra_objekta_u) Then    'poziva se prvi put registracija (dodavanja) šifre objekta na root folderu
                    regAppTbl_u.UpgradeOpen()
                    Dim regAppTblRec_u As New RegAppTableRecord
                    regAppTblRec_u.Name = sifra_objekta_u
                    regAppTbl_u.Add(regAppTblRec_u)
                    Trans.AddNewlyCreatedDBObject(regAppTblRec_u, True)
                End If

                Dim rbXdata_u(1) As TypedValue                                      ' xdata koja se ažurira na vec postavljeni blok - SADRŽI SAMO JEDINSTVENI IDENTIFIKACIJSKI BROJ
                rbXdata_u.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, sifra_objekta_u), 0)
                rbXdata_u.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, sifra_objekta_u), 1)
                Dim rb_u As New ResultBuffer(rbXdata_u)                             'nova verzija zapisa xdate
                acBlkRef.XData = rb_u


                acBlkRef.Visible = True
                ' The same visibility rules as in the first branch; they must be changed together.
                If FIKSED = "FIXEDFIRST" Or FIKSED = "FIXEDLAST" Then acBlkRef.Visible = False
                If FIKSED = "" And kota_visible = False Then acBlkRef.Visible = False

                regAppTbl_d.Dispose()
                Trans.Commit()
                Trans.Dispose()
            End If
        Finally
            ' On failure this disposes the uncommitted transaction, so no partial marker or
            ' definition is left in the drawing.
            If Not Trans Is Nothing Then
                Trans.Dispose()
            End If
        End Try

        ' The only return, so the Object result is always True; a failed step surfaces as an
        ' exception, not as a return value.
        Return True

    End Function ' KOTA_TERENA

End Module
