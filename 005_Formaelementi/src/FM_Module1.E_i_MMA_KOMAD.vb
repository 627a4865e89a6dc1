' Builds one of two schematic symbols as a block definition, lets the user place it with a drag
' jig, and tags the placed reference with extended data. E_KOMAD and MMA_KOMAD each follow the
' same path inside one transaction. They create the block named from "Vcad", NAREDBA and
' IME_LEJERA only when it is missing, and create a reference at the origin rotated by
' ROTACIJA_OBJEKTA. They pass that reference to Class_jig for Editor.Drag, and write it to model
' space only when identifikator equals 1 after the drag. The two routines differ only in the arcs
' and lines drawn into a new definition. Both read the module state NAREDBA, IME_LEJERA,
' IME_OBJEKTA, PROFIL_OBJEKTA, RADNI_TLAK and ROTACIJA_OBJEKTA, and reset identifikator before
' dragging.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Partial Module FM_Module1

    '____________________________________________________________________________________________________________________
    'PROGRAM ZA IZRADU SLAVINE ILI MONTAŽNO AKSIJALNOG MJEHA VCADSHEMA
    '____________________________________________________________________________________________________________________
    Public Sub E_KOMAD()
        '____________________________________________________________________________________________________________________
        'E KOMAD -----> P=ODREDIŠNI FITING NEJEDNAKIH PROMJERA PLAVI (MULTI1) NARANDZASTI(MULTI2) PROIZVOD O RAZ
        '____________________________________________________________________________________________________________________

        'Referenciranje Aktivnog Dokumenta
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        'Referenciranje bazi aktivnog Dokumenta
        Dim db As Database = doc.Database
        ' The origin serves as the base point of every entity drawn into the block and as the
        ' reference's starting position, so the block's insertion point is this point of the
        ' symbol.
        Dim starttocka As New Point3d(0, 0, 0)
        ' The definition, the application registration and the reference all live in this one
        ' transaction, and Commit is reached only on acceptance. On any other path End Using
        ' disposes it uncommitted, which aborts it, so a definition created during this call is
        ' discarded as well.
        Using trana As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable
            ' The table is opened for read, because most calls only look up the existing name and
            ' write access is requested only when a record must be added.
            bt = trana.GetObject(db.BlockTableId, OpenMode.ForRead)
            'Provjera da li vec postoji Blok table record
            If bt.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                ' UpgradeOpen switches the table to write mode, which bt.Add needs; the branch for
                ' an existing block never upgrades.
                bt.UpgradeOpen()
                Dim btr As New BlockTableRecord
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' With Explodable set to False the placed symbol cannot be broken into its loose
                ' arc and lines, so it stays one reference carrying the xdata.
                btr.Explodable = False
                bt.Add(btr)
                ' Registering the new record with the transaction makes its fate follow Commit or
                ' abort together with everything else created below.
                trana.AddNewlyCreatedDBObject(btr, True)
                '____________________________________________________________________________________________________________________
                'INTEGRACIJA TIJELA U BLOK
                '____________________________________________________________________________________________________________________
                Dim toc4, toc5, toc6, toc7, toc8 As Point3d
                '3___________________________________________________________________________
                'CRTANJE KRUŽNICE SREDIŠTE TOC1 RADIUS 0.15
                'PLAVA MAX 6,2 MM; MIN 3,2 MM
                '1___________________________________________________________________________

                toc4 = PolarPoint(starttocka, KUT180, 0.3)
                ' Arc draws counterclockwise from its start angle to its end angle, so the order
                ' KUT270 then KUT90 selects which half of the 0.15 circle around toc4 appears;
                ' swapping them gives the other half.
                Dim l1 As New Arc(toc4, 0.15, KUT270, KUT90)
                ' No Layer is assigned to the arc, so it keeps whatever layer SetDatabaseDefaults
                ' gives it, while the three lines are put on IME_LEJERA.
                l1.SetDatabaseDefaults(db)
                btr.AppendEntity(l1)
                trana.AddNewlyCreatedDBObject(l1, True)
                '2___________________________________________________________________________
                toc5 = PolarPoint(starttocka, KUT0, 0.3)
                'CRTANJE KRUŽNICE SREDIŠTE TOC2 RADIUS 0.15
                'NARANDZASTA MAX 9,5 MM; MIN 7,35 MM
                '2___________________________________________________________________________
                toc6 = PolarPoint(starttocka, KUT180, 0.15)
                ' toc7 and toc8 lie 0.24 from toc5 along KUT90 and KUT270, so l3 and l4 together
                ' form a 0.48 bar through the end of l2 at toc5.
                toc7 = PolarPoint(toc5, KUT90, 0.24) '20mm + 4,45mm
                toc8 = PolarPoint(toc5, KUT270, 0.24)

                'CRTA DUŽINU IZ TOC3 DO TOC4
                'PLAVA MAX 6 M MIN 3M
                Dim l2 As New Line(toc6, toc5)
                ' SetDatabaseDefaults assigns the drawing's current layer and other defaults, so
                ' Layer must be set after it or the default would overwrite it. Since toc6 (0.15)
                ' and toc4 (0.3) are both taken from starttocka along KUT180, toc6 is 0.3 − 0.15 =
                ' 0.15 from toc4, which is the arc radius, so l2 starts on the arc's circle.
                l2.SetDatabaseDefaults(db)
                l2.Layer = IME_LEJERA
                btr.AppendEntity(l2)
                trana.AddNewlyCreatedDBObject(l2, True)
                'CRTA DUŽINU IZ TOC4 DO TOC6
                'NARANDZASTA MAX  8 M MIN 6 M
                Dim l3 As New Line(toc5, toc7)
                l3.SetDatabaseDefaults(db)
                l3.Layer = IME_LEJERA
                btr.AppendEntity(l3)
                trana.AddNewlyCreatedDBObject(l3, True)
                'CRTA DUŽINU IZ TOC4 DO TOC5
                'NARANDZASTA MAX  8 M MIN 6 M
                Dim l4 As New Line(toc5, toc8)
                l4.SetDatabaseDefaults(db)
                l4.Layer = IME_LEJERA
                btr.AppendEntity(l4)
                trana.AddNewlyCreatedDBObject(l4, True)
                '___________________________________________________________________________
                'STAVLJANJE OSNOVNOG STANJA BLOKA NA TOC GDJE ĆE BITI POSTAVLJENO
                Dim idblock As ObjectId = bt.Item(btr.Name)

                ' The reference starts at the origin; whatever the jig changes on this same object
                ' decides where it ends up.
                Dim blkRef As New BlockReference(starttocka, idblock)
                ' identifikator is cleared just before the drag, so only what happens during this
                ' drag can raise it to 1; a 1 left by an earlier placement would otherwise insert
                ' the symbol even after a cancel.
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA
                ' Class_jig receives blkRef itself, not a copy made here, so the position and
                ' rotation it applies are the ones later saved.
                Dim artikl As New Class_jig(blkRef)
                Dim ed As Editor = doc.Editor
                ' The status returned by Drag is not checked; acceptance is taken solely from
                ' identifikator.
                ed.Drag(artikl)
                '___________________________________________________________________________
                'UPIS XDATE U ARTIKL___________________________________________________________________
                If identifikator = 1 Then
                    Dim rat As RegAppTable
                    ' The registered-application table is opened for read and upgraded below only
                    ' when "VcadShema" is missing.
                    rat = trana.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    'Provjera da li vec postoji Blok table record
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        ' An application name must be registered in the drawing before XData may
                        ' carry it, so the record is added here in the same transaction before
                        ' blkRef.XData is assigned.
                        trana.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    ' rb(10) declares eleven slots, 0 to 10. Slot 0 must be the application name,
                    ' slots 1 to 3 hold IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK, and slots 4 to
                    ' 10 hold seven "0" strings. Changing the order or the count changes what each
                    ' position holds.
                    Dim rb(10) As TypedValue
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rbuf As New ResultBuffer(rb)
                    ' The xdata is attached while the reference is still outside the database; the
                    ' following step keeps the dragged X and Y but forces Z to 0, so the symbol
                    ' lies in the XY plane.
                    blkRef.XData = rbuf
                    '_________________________________________________________________
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0)
                    ' Defaults are applied after positioning and are then overridden by IME_LEJERA
                    ' for the layer, the same ordering the lines use.
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    ' Model space is opened for write only after acceptance, so a cancelled drag
                    ' never touches it.
                    Dim bts As BlockTableRecord = trana.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Only the branch that creates a new block sets model space's Origin, to the
                    ' same (0,0,0) point.
                    bts.Origin = starttocka
                    bts.AppendEntity(blkRef)
                    trana.AddNewlyCreatedDBObject(blkRef, True)

                    ' Commit makes the new definition, the registration if one was added, and the
                    ' reference permanent together.
                    trana.Commit()
                    rat.Dispose()
                    trana.Dispose()
                Else
                    ' A reference never appended to the database is not owned by the transaction,
                    ' so it is disposed here directly.
                    blkRef.Dispose()
                End If
            Else
                'Ako postoji Blok table record provjera da li postoji record s točnom dužinom
                Dim ime_bloka As String = "Vcad" & NAREDBA & IME_LEJERA
                ' The existing definition is reused and nothing is redrawn, so edits to the
                ' drawing code above reach only drawings that lack a block with this name.
                Dim idb As ObjectId = bt.Item(ime_bloka)

                Dim blkRef As New BlockReference(starttocka, idb)
                ' The placement sequence is the same as in the new-block branch: identifikator is
                ' reset, the rotation is applied and the reference is dragged.
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA
                Dim artikl As New Class_jig(blkRef)
                Dim ed As Editor = doc.Editor
                ed.Drag(artikl)

                '___________________________________________________________________________
                'UPIS XDATE U ARTIKL___________________________________________________________________
                If identifikator = 1 Then
                    Dim rat As RegAppTable
                    rat = trana.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    'Provjera da li vec postoji Blok table record
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        trana.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    ' The xdata layout is identical to the other branch, which keeps references
                    ' placed on either path readable the same way.
                    Dim rb(10) As TypedValue
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rbuf As New ResultBuffer(rb)
                    blkRef.XData = rbuf
                    '_________________________________________________________________
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0)
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    ' This branch appends the reference without assigning model space's Origin.
                    Dim bts As BlockTableRecord = trana.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    bts.AppendEntity(blkRef)
                    trana.AddNewlyCreatedDBObject(blkRef, True)

                    ' Only the reference and the registration, if it was new, are committed here,
                    ' because the block definition already existed.
                    trana.Commit()
                    rat.Dispose()
                    trana.Dispose()
                Else
                    ' A cancelled placement in this branch leaves the drawing unchanged apart from
                    ' the disposed reference.
                    blkRef.Dispose()
                End If
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Follows the same flow as E_KOMAD, but a new definition holds two mirrored half-arcs joined
    ''' by a line, plus a stem from the origin ending in a crossbar.
    ''' </summary>
    Public Sub MMA_KOMAD()
        '____________________________________________________________________________________________________________________
        'MMA KOMAD -----> P=ODREDIŠNI FITING NEJEDNAKIH PROMJERA MONTAŽNO AKSIJALNOG MJEHA U SLUČAJU MONTAŽE
        '____________________________________________________________________________________________________________________
        'Referenciranje Aktivnog Dokumenta
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        'Referenciranje bazi aktivnog Dokumenta
        Dim db As Database = doc.Database
        Dim starttocka As New Point3d(0, 0, 0)
        ' As in E_KOMAD, everything created below survives only if the drag is accepted and Commit
        ' is reached; otherwise the transaction aborts when End Using disposes it.
        Using trana As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable
            bt = trana.GetObject(db.BlockTableId, OpenMode.ForRead)
            'Provjera da li vec postoji Blok table record
            If bt.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then
                ' Write access is requested only when the block must be created.
                bt.UpgradeOpen()
                Dim btr As New BlockTableRecord
                btr.Name = "Vcad" & NAREDBA & IME_LEJERA
                ' With Explodable set to False the symbol stays one reference, so its xdata stays
                ' attached.
                btr.Explodable = False
                bt.Add(btr)
                trana.AddNewlyCreatedDBObject(btr, True)
                '____________________________________________________________________________________________________________________
                'INTEGRACIJA TIJELA U BLOK
                '____________________________________________________________________________________________________________________
                Dim toc1, toc2, toc3, toc4, toc5, toc6, toc7 As Point3d
                '3___________________________________________________________________________
                'CRTANJE KRUŽNICE SREDIŠTE TOC1 RADIUS 0.15
                'PLAVA MAX 6,2 MM; MIN 3,2 MM
                '1___________________________________________________________________________

                toc1 = PolarPoint(starttocka, KUT180, 0.3)
                ' The start and end angles run counterclockwise, so KUT270 to KUT90 picks one half
                ' of the circle around toc1.
                Dim l1 As New Arc(toc1, 0.15, KUT270, KUT90)
                l1.SetDatabaseDefaults(db)
                btr.AppendEntity(l1)
                trana.AddNewlyCreatedDBObject(l1, True)
                '_________________________________________________________________________
                toc2 = PolarPoint(starttocka, KUT0, 0.3)
                ' The angles are swapped relative to l1, so this arc is the opposite half of its
                ' circle and the two arcs mirror each other across starttocka.
                Dim l2 As New Arc(toc2, 0.15, KUT90, KUT270)
                l2.SetDatabaseDefaults(db)
                btr.AppendEntity(l2)
                trana.AddNewlyCreatedDBObject(l2, True)
                '3___________________________________________________________________________
                'CRTANJE KRUŽNICE SREDIŠTE TOC2 RADIUS 0.15
                'NARANDZASTA MAX 9,5 MM; MIN 7,35 MM
                '2___________________________________________________________________________
                toc3 = PolarPoint(starttocka, KUT0, 0.15)
                ' toc3 and toc4 are each 0.15 from the origin, 0.3 − 0.15 = 0.15 from their arc
                ' centres, which equals the radius, so l4 spans 0.3 and touches both circles.
                toc4 = PolarPoint(starttocka, KUT180, 0.15)
                ' toc5 lies 0.3 along KUT90, making l5 a 0.3 stem. toc6 and toc7 lie 0.24 either
                ' side of toc5 along KUT180 and KUT0, so l3 is a 0.48 crossbar centred on the
                ' stem's end.
                toc5 = PolarPoint(starttocka, KUT90, 0.3) '20mm + 4,45mm
                toc6 = PolarPoint(toc5, KUT180, 0.24)
                toc7 = PolarPoint(toc5, KUT0, 0.24)

                'CRTA DUŽINU IZ TOC3 DO TOC4
                'PLAVA MAX 6 M MIN 3M
                Dim l3 As New Line(toc6, toc7)
                ' Layer is set after SetDatabaseDefaults so the default layer does not replace
                ' IME_LEJERA; the two arcs get no explicit layer.
                l3.SetDatabaseDefaults(db)
                l3.Layer = IME_LEJERA
                btr.AppendEntity(l3)
                trana.AddNewlyCreatedDBObject(l3, True)
                'CRTA DUŽINU IZ TOC4 DO TOC6
                'NARANDZASTA MAX  8 M MIN 6 M
                Dim l4 As New Line(toc4, toc3)
                l4.SetDatabaseDefaults(db)
                l4.Layer = IME_LEJERA
                btr.AppendEntity(l4)
                trana.AddNewlyCreatedDBObject(l4, True)
                'CRTA DUŽINU IZ TOC4 DO TOC5
                'NARANDZASTA MAX  8 M MIN 6 M
                Dim l5 As New Line(starttocka, toc5)
                l5.SetDatabaseDefaults(db)
                l5.Layer = IME_LEJERA
                btr.AppendEntity(l5)
                trana.AddNewlyCreatedDBObject(l5, True)
                '___________________________________________________________________________
                'STAVLJANJE OSNOVNOG STANJA BLOKA NA TOC GDJE ĆE BITI POSTAVLJENO
                Dim idblock As ObjectId = bt.Item(btr.Name)

                Dim blkRef As New BlockReference(starttocka, idblock)
                ' The reset before the drag ensures a stale 1 from an earlier placement cannot
                ' cause an insert after a cancel.
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA
                Dim artikl As New Class_jig(blkRef)
                Dim ed As Editor = doc.Editor
                ' The jig works on blkRef directly; afterwards only identifikator decides whether
                ' it is kept.
                ed.Drag(artikl)
                '___________________________________________________________________________
                'UPIS XDATE U ARTIKL___________________________________________________________________
                If identifikator = 1 Then
                    Dim rat As RegAppTable
                    rat = trana.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    'Provjera da li vec postoji Blok table record
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        ' The application must be registered before the XData below references it,
                        ' or assigning the XData fails.
                        trana.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    ' The layout is the same eleven slots as E_KOMAD: the application name,
                    ' IME_OBJEKTA, PROFIL_OBJEKTA, RADNI_TLAK and seven "0" strings.
                    Dim rb(10) As TypedValue
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rbuf As New ResultBuffer(rb)
                    blkRef.XData = rbuf
                    '_________________________________________________________________
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0)
                    ' The dragged X and Y are kept with Z forced to 0, and then the defaults are
                    ' applied and their layer is replaced by IME_LEJERA.
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    Dim bts As BlockTableRecord = trana.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' As in E_KOMAD, only the new-block branch sets model space's Origin.
                    bts.Origin = starttocka
                    bts.AppendEntity(blkRef)
                    trana.AddNewlyCreatedDBObject(blkRef, True)

                    ' The definition, the registration and the reference are committed as one
                    ' unit.
                    trana.Commit()
                    rat.Dispose()
                    trana.Dispose()
                Else
                    ' The unplaced reference was never added to the database, so it is disposed
                    ' explicitly.
                    blkRef.Dispose()
                End If
            Else 'Ako postoji Blok table record provjera da li postoji record s točnom dužinom
                Dim ime_bloka As String = "Vcad" & NAREDBA & IME_LEJERA
                ' The existing definition is reused unchanged, so the geometry above applies only
                ' where the name does not exist yet.
                Dim idb As ObjectId = bt.Item(ime_bloka)

                Dim blkRef As New BlockReference(starttocka, idb)
                ' This branch uses the same reset, rotation and drag sequence as the new-block
                ' branch.
                identifikator = 0
                blkRef.Rotation = ROTACIJA_OBJEKTA
                Dim artikl As New Class_jig(blkRef)
                Dim ed As Editor = doc.Editor
                ed.Drag(artikl)

                '___________________________________________________________________________
                'UPIS XDATE U ARTIKL___________________________________________________________________
                If identifikator = 1 Then
                    Dim rat As RegAppTable
                    rat = trana.GetObject(db.RegAppTableId, OpenMode.ForRead)
                    ' The application is registered on first use, since XData may only name a
                    ' registered application.
                    If rat.Has("VcadShema") = False Then
                        rat.UpgradeOpen()
                        Dim ratr As New RegAppTableRecord
                        ratr.Name = "VcadShema"
                        rat.Add(ratr)
                        trana.AddNewlyCreatedDBObject(ratr, True)
                    End If

                    ' The xdata layout must stay identical to the other branches so every placed
                    ' reference carries the same positions.
                    Dim rb(10) As TypedValue
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
                    rb.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
                    Dim rbuf As New ResultBuffer(rb)
                    blkRef.XData = rbuf
                    '_________________________________________________________________
                    blkRef.Position = New Point3d(blkRef.Position.X, blkRef.Position.Y, 0)
                    blkRef.SetDatabaseDefaults(db)
                    blkRef.Layer = IME_LEJERA
                    ' Model space is opened for write only after the drag has been accepted.
                    Dim bts As BlockTableRecord = trana.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    bts.AppendEntity(blkRef)
                    trana.AddNewlyCreatedDBObject(blkRef, True)

                    ' Only the reference and any new registration are committed here, because the
                    ' definition already existed.
                    trana.Commit()
                    rat.Dispose()
                    trana.Dispose()
                Else
                    ' On a cancel nothing was added to the database, so only the reference needs
                    ' disposing.
                    blkRef.Dispose()
                End If
            End If
        End Using
    End Sub
End Module
