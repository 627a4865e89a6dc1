' Holds the session-wide state of the add-in as public module fields, plus three drawing helpers
' that each open the active document's database in their own transaction. promjeni_vidljivost_tdi
' selects TEXT entities by their xdata and shows or hides those whose layer-keyed record is typed
' "TDI". crtaj_luk builds a bent, spline-fit 3D polyline through an insertion point and sweeps a
' circle along it into a solid. It then hands the solid to izmjena_lejer_solida, which sets its
' layer and ESScad tag. Its transactions nest three deep, so nothing is saved unless the outermost
' one commits.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Partial Module Module1
    Public ESSCAD_VERZIJA As Integer = 20
#Region "Road"
    'DIMENZIJA OBLOGE
    Public rac_kota As Integer
    Public lejer_v20 As String


    'PROVJERA LICENCE-POM-SERVER
    Public POM_SERVER_TEKST As String = "https://licenses.example/api/licenses/"
    Public POM_SERVER As Integer
    Public POM_SERVER_EMAIL As String
#End Region

    ''' <summary>
    ''' Win32 SetFocus through P/Invoke: gives keyboard focus to the window handle passed in and
    ''' returns the handle that had focus before, or zero on failure.
    ''' </summary>
    Public Declare Auto Function SetFocus Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr

#Region "List"
    Public v19_PUTANJA As String
    Public v19_rollover As Integer
    Public v19_postojeci_teren As Integer
    Public v19_farbaj_uzduzni As Integer
    Public MINIMALNA_DUBINA As Double
    Public OBLOGA_ISKOP As Double
    Public KT_RAZLIKA As Double
    Public ESS_I_OKNA As Integer
    Public promjena_pos_uzduznog As Integer
    ''' <summary>
    ''' Created with New when the module is first touched, so these form and control instances are
    ''' single shared objects kept for the whole session and reused on each showing.
    ''' </summary>
    Public frm_kanal As New kanal
    Public frm_cijev As New Form1
    Public ime_dwga_3d_PT As String
    Public ime_dwga_3d_UT As String
#End Region


    ''' <summary>
    ''' Module fields are shared by every open document, so these point lists keep their contents
    ''' across commands and drawings until some code clears them.
    ''' </summary>
    Public lista_UT_point1_3d As List(Of Point3d) = New List(Of Point3d)()
    Public lista_UT_point2_3d As List(Of Point3d) = New List(Of Point3d)()
    Public lista_UT_point3_3d As List(Of Point3d) = New List(Of Point3d)()
    Public lista_PT_point1_3d As List(Of Point3d) = New List(Of Point3d)()
    Public lista_PT_point2_3d As List(Of Point3d) = New List(Of Point3d)()
    Public lista_PT_point3_3d As List(Of Point3d) = New List(Of Point3d)()
    Public round_posto As Integer = 3 '3=centimetar

    Public LISTA_slike_UZDUZNOG As List(Of Integer) = New List(Of Integer)()
    Public public_show_alat As Integer
    Public PUBLIC_POPRECNI_NAREDBA_INT As Integer
    Public SELEKTIRANI_BR_KANALA_PUBLIC As Integer
    Public PROMJENI_NAREDBU_BR_KANALA_PUBLIC As Integer
    Public frm_Postavke As New Form4
    Public G_PODATAK_DEB_CIJEV_ID As String
    Public G_PODATAK4_CIJEV_ID As String
    Public G_PODATAK7_CIJEV_ID As String
    Public FLIP_UZDUZNI_PUBLIC As String
    Public broj_k_zakreni_kanal_public As String
    Public LEJER_GL_OBJEKTA_zakreni_kan As String
    Public dbl_pros_RAZUPIRANJE As Double
    Public STR_Vrsta_Kanala As String
    Public STR_Naziv_Kanala As String
    Public alat_int As Integer
    Public ispitaj_broj As Integer
    Public vrati_tocku_kvadrat As Point3d
    Public identifikator_kvadrat As Integer
    Public posalji_tocku_kvadrat As Point3d
    Public ESS_3D_TEREN As Integer
    Public d_iskopa_za_iskop As Double
    Public PROMJENA_CELIJE As Integer
    Public ident_BETONSKE_CIJEVI As Boolean
    Public IDENTIFIKATOR_ISKOP As Integer
    Public VRATI_TOCKU_ISKOPA As Point3d
    Public broj_zaglavlja_PUBLIC As Double
    Public LISTA_td_ID As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' ObjectIds are valid only in the database they were read from; a list filled in one drawing
    ''' does not identify entities in another open drawing.
    ''' </summary>
    Public LISTA_kt_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_ku_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_ki_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_kd_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_okna_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public pro_okna_sirina As Double
    Public pro_okna As Boolean
    Public LISTA_tekst_ro_KT_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_tekst_ro_KN_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public razupiranje As Boolean
    Public min_razupiranja As Double
    Public kut_beta As Integer
    Public LISTA_OBJECT_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_PAD_OB_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_KT_OB_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_KN_OB_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_RO_OBJECT_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public LISTA_ROT_OBJECT_ID As List(Of ObjectId) = New List(Of ObjectId)()
    Public SIRINA_ROVA As String
    Public preskoci_naredbu As Integer
    Public iden_promjena_koljeno_str As String
    Public iden_promjena_koljeno_broj As Integer
    Public ime_okna_refresh_broj As Integer
    Public ime_okna_refresh As String
    Public brojac_puta As Integer
    Public brojac_puta_GEOMODUL As Integer
    Public VIPkorisnik As String
    Public VIPkorisnik_GEOMODUL As String
    Public PRVA_TOCKA_3D As Point3d
    ''' <summary>
    ''' One declaration creates four separate Double fields, all starting at 0.
    ''' </summary>
    Public ni_3d, nj_3d, nk_3d, suma_3d As Double
    Public NAREDBA_POSTAVKE As Integer

#Region "FORME"
    Public frm_pop1 As New Form_pop1
    Public frm_pick_inst As New Form_PICK_INST_U
    Public frm_pop_kota As New Form_pop_kota
    Public frm_insro As New Form2
    Public frm_pr_okna As New Form_pr_okna
#End Region

#Region "Uzduzni iscrtavanje"
    Public b_crtanje_cijevi_1 As Boolean
    Public timedate_specifikacija_public As String
    Public layer_specifikacija_public As String
    Public ESS_SIT As String

    Public ESS_V_TEKSTA As Integer
    Public ESS_N_DULJINA As Integer

    ''' <summary>
    ''' Decimal rather than Double, so it keeps base-10 values exactly and needs conversion when
    ''' mixed with the Double geometry fields.
    ''' </summary>
    Public ESS_P_PAD As Decimal
    Public ESS_V_RO1_TEKSTA As Integer
    Public ESS_V_RO2_TEKSTA As Integer
    Public ESS_POINTER As Integer


    Public strLejer As String
    Public LEJER_GL_OBJEKTA As String
    Public tocka1_ENDPOINT As Point3d
    Public tocka1_STARTPOINT As Point3d

    Public pokazatelj_LIN As Integer
    Public POKAZATELJ_LIN_KRAJA As Integer
    Public vrati_tocku_PM As Point3d

    Public Sdistanca As Double
    Public prva_duljina_tipa2 As Double

    Public mypalleteWD As New UserControl1

    Public podatak17_kanal As String
    Public podatak2_kanal As String
    Public podatak11_kanal As String
    Public podatak12_kanal As String
    Public identifikator_kanal As Integer
    Public v_tocka_kanala As Point3d
    Public stara_v_tocka_kanala As Point3d
    Public x_kanala As Integer

    Public spec_tip_ro As Integer = 0
    Public spec_broj_ro As Integer = 0
    Public brojac_sahti As Integer

    Public kut_kanal As Double

    Public dulj As Double
    Public xxx_kanal As Integer
    Public ESS_BROJ_KANALA_K As String
    Public ESS_TIP_KANALA_K As String
    Public ESS_IME_KANALA_K As String
    Public ESS_TIP_ODVODNJE_K As String
    Public ESS_PRO_K As String
    Public ESS_MAT_K As String
    Public ESS_DN_K As String
    Public ESS_SN_K As String
    Public ESS_TIP_CIJEVI_K As String
    Public ESS_ISPISI_TEKST_K As String
    Public ESS_DODAJ_MATERIJAL_K As String
    Public ESS_D_ISKOPA As Double
    Public ESS_SKALA As Double
    Public INSERTIRANJE_ur As Integer
    Public INSERTIRANJE_sl As Integer
    Public b_crtanje_cijevi As Boolean
    Public identifikator As Integer
    Public identifikator1 As Integer
    Public INSERTIRANJE_ro As Integer
    Public SUFIX_RO As Integer
    Public Specifikacija_id As ObjectId
    Public tocka1 As Point3d
    Public rotacija1 As Double
    Public objekt As BlockReference
    Public pokazatelj As Integer
    Public ES_LIN_PM_ID As ObjectId
    Public move_id As ObjectId
    Public tocka1_move As Point3d
    Public rotacija1_move As Double
    Public identifikator_move As Integer
    Public vrati_tocku_move As Point3d
    Public podatak2_move As String
    Public podatak17_move As String
    Public podatak11_move As String
    Public podatak12_move As String
    Public VARIJABLA_MOVE As String
    Public SUFIX_SL As Integer
    Public spec_x_ro As String
    Public spec_y_ro As String

    ''' <summary>
    ''' Each of the _CI, _RO and _SL groups has 23 string slots numbered 0 to 22; all start as
    ''' Nothing, not as empty strings.
    ''' </summary>
    Public G_PODATAK_0_CI As String
    Public G_PODATAK_1_CI As String
    Public G_PODATAK_2_CI As String
    Public G_PODATAK_3_CI As String
    Public G_PODATAK_4_CI As String
    Public G_PODATAK_5_CI As String
    Public G_PODATAK_6_CI As String
    Public G_PODATAK_7_CI As String
    Public G_PODATAK_8_CI As String
    Public G_PODATAK_9_CI As String
    Public G_PODATAK_10_CI As String
    Public G_PODATAK_11_CI As String
    Public G_PODATAK_12_CI As String
    Public G_PODATAK_13_CI As String
    Public G_PODATAK_14_CI As String
    Public G_PODATAK_15_CI As String
    Public G_PODATAK_16_CI As String
    Public G_PODATAK_17_CI As String
    Public G_PODATAK_18_CI As String
    Public G_PODATAK_19_CI As String
    Public G_PODATAK_20_CI As String
    Public G_PODATAK_21_CI As String
    Public G_PODATAK_22_CI As String

    Public G_PODATAK_0_RO As String
    Public G_PODATAK_1_RO As String
    Public G_PODATAK_2_RO As String
    Public G_PODATAK_3_RO As String
    Public G_PODATAK_4_RO As String
    Public G_PODATAK_5_RO As String
    Public G_PODATAK_6_RO As String
    Public G_PODATAK_7_RO As String
    Public G_PODATAK_8_RO As String
    Public G_PODATAK_9_RO As String
    Public G_PODATAK_10_RO As String
    Public G_PODATAK_11_RO As String
    Public G_PODATAK_12_RO As String
    Public G_PODATAK_13_RO As String
    Public G_PODATAK_14_RO As String
    Public G_PODATAK_15_RO As String
    Public G_PODATAK_16_RO As String
    Public G_PODATAK_17_RO As String
    Public G_PODATAK_18_RO As String
    Public G_PODATAK_19_RO As String
    Public G_PODATAK_20_RO As String
    Public G_PODATAK_21_RO As String
    Public G_PODATAK_22_RO As String

    Public G_PODATAK_0_SL As String
    Public G_PODATAK_1_SL As String
    Public G_PODATAK_2_SL As String
    Public G_PODATAK_3_SL As String
    Public G_PODATAK_4_SL As String
    Public G_PODATAK_5_SL As String
    Public G_PODATAK_6_SL As String
    Public G_PODATAK_7_SL As String
    Public G_PODATAK_8_SL As String
    Public G_PODATAK_9_SL As String
    Public G_PODATAK_10_SL As String
    Public G_PODATAK_11_SL As String
    Public G_PODATAK_12_SL As String
    Public G_PODATAK_13_SL As String
    Public G_PODATAK_14_SL As String
    Public G_PODATAK_15_SL As String
    Public G_PODATAK_16_SL As String
    Public G_PODATAK_17_SL As String
    Public G_PODATAK_18_SL As String
    Public G_PODATAK_19_SL As String
    Public G_PODATAK_20_SL As String
    Public G_PODATAK_21_SL As String
    Public G_PODATAK_22_SL As String

    ''' <summary>
    ''' Thirty string slots, numbered from 1 rather than 0, unlike the G_PODATAK groups above.
    ''' </summary>
    Public podatak1_c As String
    Public podatak2_c As String
    Public podatak3_c As String
    Public podatak4_c As String
    Public podatak5_c As String
    Public podatak6_c As String
    Public podatak7_c As String
    Public podatak8_c As String
    Public podatak9_c As String
    Public podatak10_c As String
    Public podatak11_c As String
    Public podatak12_c As String
    Public podatak13_c As String
    Public podatak14_c As String
    Public podatak15_c As String
    Public podatak16_c As String
    Public podatak17_c As String
    Public podatak18_c As String
    Public podatak19_c As String
    Public podatak20_c As String
    Public podatak21_c As String
    Public podatak22_c As String
    Public podatak23_c As String
    Public podatak24_c As String
    Public podatak25_c As String
    Public podatak26_c As String
    Public podatak27_c As String
    Public podatak28_c As String
    Public podatak29_c As String
    Public podatak30_c As String
#End Region

    ''' <summary>
    ''' Angles in radians, rounded to ten decimals: 90 degrees is pi/2 and 360 is 2*pi. Comparing
    ''' computed angles against them needs a tolerance.
    ''' </summary>
    Public kut270 As Double = 4.7123889804
    Public kut180 As Double = 3.1415926536
    Public kut90 As Double = 1.5707963268
    Public kut0 As Double = 0
    Public kut45 As Double = 0.7853981634
    Public kut360 As Double = 6.2831853072
    Public kut225 As Double = 3.926990817
    Public kut135 As Double = 2.3561944902
    Public kut315 As Double = 5.4977871438

    ''' <summary>
    ''' Writes 0 to the STARTUP system variable; On Error Resume Next swallows any failure, so the
    ''' call never throws.
    ''' </summary>
    Public Sub gasi_start_bar()
        On Error Resume Next

        ' start bar
        ' kad se fla pokrece
        Bricscad.ApplicationServices.Application.SetSystemVariable("STARTUP", 0)

    End Sub

    ''' <summary>
    ''' Shows or hides TEXT entities whose record says "TDI". It returns False on every path, so
    ''' callers cannot learn from the result whether anything changed; lejer_teksta is not read.
    ''' </summary>
    Public Function promjeni_vidljivost_tdi(oib_ob As String, vidljivost As Boolean, lejer_teksta As String)


        Dim Type_BlockName As String = "0"
        'oib
        Dim Konacni_vrijednost As String = "0"
        ' Declared outside the loop and reset for each text, so a buffer with fewer than three
        ' items leaves the type at "0".
        Dim Konacni_type As String = "0"

        Dim acDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = acDoc.Database


        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            ' ULAZ U TOCKU SELEKCIJE


            Dim objectIdCollection As New ObjectIdCollection

            ' Five filter items, combined with AND: the <not ... not> group drops entities
            ' carrying ESScad xdata, item 3 restricts the type to TEXT, and item 4 requires xdata
            ' registered under the application name in oib_ob.
            Dim filter(4) As Teigha.DatabaseServices.TypedValue
            filter(0) = New Teigha.DatabaseServices.TypedValue(CInt(Teigha.DatabaseServices.DxfCode.Operator), "<not")
            filter(1) = New Teigha.DatabaseServices.TypedValue(CInt(Teigha.DatabaseServices.DxfCode.ExtendedDataRegAppName), "ESScad")
            filter(2) = New Teigha.DatabaseServices.TypedValue(CInt(Teigha.DatabaseServices.DxfCode.Operator), "not>")
            ' DxfCode.Start takes a comma-separated list of entity type names; the trailing comma
            ' adds an empty name, so in effect only TEXT entities pass.
            filter(3) = New Teigha.DatabaseServices.TypedValue(CInt(Teigha.DatabaseServices.DxfCode.Start), "Text,")
            filter(4) = New Teigha.DatabaseServices.TypedValue(CInt(Teigha.DatabaseServices.DxfCode.ExtendedDataRegAppName), oib_ob) 'oib


            Dim myFilter1 = New SelectionFilter(filter)
            Dim ed = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            ' SelectAll scans the whole drawing without prompting the user. When nothing matches,
            ' the status is not OK, the loop is skipped and the empty transaction is simply
            ' committed.
            Dim selRes = ed.SelectAll(myFilter1)

            If selRes.Status = PromptStatus.OK Then
                Dim selSet As Bricscad.EditorInput.SelectionSet = selRes.Value
                objectIdCollection = New ObjectIdCollection(selSet.GetObjectIds)

                Dim objId As Object
                Dim acBREl As Teigha.DatabaseServices.Entity
                Dim acResBuf As Teigha.DatabaseServices.ResultBuffer
                Dim AcDbText As Teigha.DatabaseServices.DBText


                For Each objId In objectIdCollection

                    ' Every selected object is opened for write, so locked layers or other write
                    ' failures throw out of the function before any commit.
                    acBREl = CType(acTrans.GetObject(objId, Teigha.DatabaseServices.OpenMode.ForWrite), Teigha.DatabaseServices.Entity)

                    If TypeOf acBREl Is Teigha.DatabaseServices.DBText Then
                        AcDbText = CType(acTrans.GetObject(objId, Teigha.DatabaseServices.OpenMode.ForWrite), Teigha.DatabaseServices.DBText)

                        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                        Dim i As Integer = 0
                        Dim typedvalue As Teigha.DatabaseServices.TypedValue
                        Dim enumerator As Teigha.DatabaseServices.ResultBufferEnumerator


                        ' The record is looked up under the text's layer name plus "_P", not under
                        ' oib_ob. For example, a text on layer "K1" is read from application
                        ' "K1_P".
                        acResBuf = acBREl.GetXDataForApplication(AcDbText.Layer & "_P")
                        If acResBuf Is Nothing Then
                            ' Returning here disposes the transaction without committing. One text
                            ' lacking the layer record therefore ends the call and discards the
                            ' visibility changes already made to earlier texts in this pass.
                            acTrans.Dispose()
                            Return False
                        End If
                        ' Reset for each text so a type left over from the previous text cannot
                        ' make this one match.
                        Konacni_type = "0"
                        enumerator = acResBuf.GetEnumerator
                        ' Item 0 is the application name, item 1 goes to Konacni_vrijednost and
                        ' item 2 to Konacni_type. For example, the buffer ("K1_P", "A7", "TDI")
                        ' gives value "A7" and type "TDI"; any further items are ignored.
                        While enumerator.MoveNext
                            typedvalue = enumerator.Current
                            If i = 1 Then
                                'atribut Oznaka voda
                                Konacni_vrijednost = typedvalue.Value.ToString
                            End If
                            If i = 2 Then
                                Konacni_type = typedvalue.Value.ToString
                            End If

                            i = i + 1
                        End While

                        ' Exact, case-sensitive comparison: "tdi" does not match, and texts of any
                        ' other type keep their current visibility.
                        If Konacni_type = "TDI" Then


                            AcDbText.Visible = vidljivost
                        End If

                    End If

                Next

            End If
            ' Commits all visibility changes together, so they appear as one undoable step or not
            ' at all.
            acTrans.Commit()
            acTrans.Dispose()

        End Using

        Return False
    End Function

    ''' <summary>
    ''' Puts an ESS3d solid on layer strLejer with the ESScad record ("3D") by which the next ESS3d
    ''' erases it. Opens the entity for write in its own transaction. When called inside another
    ''' transaction it nests, so the change is saved only when the outer one also commits.
    ''' </summary>
    Public Sub izmjena_lejer_solida(object_id As ObjectId, strLejer As String)
        Dim acDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = acDoc.Database

        If object_id <> ObjectId.Null Then
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

                Dim ent As Teigha.DatabaseServices.Entity
                ent = acTrans.GetObject(object_id, OpenMode.ForWrite)

                ent.Layer = strLejer
                ent.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "ESScad"), New TypedValue(DxfCode.ExtendedDataAsciiString, "#"), New TypedValue(DxfCode.ExtendedDataAsciiString, "3D"))
                acTrans.Commit()
                acTrans.Dispose()
            End Using
        End If

    End Sub


    ''' <summary>
    ''' Draws a solid tube of radius dimenzija_luka bent through tocka_ins. vector_1 and vector_2
    ''' give the two leg directions, S_or_E_1 and S_or_E_2 pick their signs, and duljina1 and
    ''' duljina2 set how far the legs reach. The solid goes to model space on layer leyer_j, and the
    ''' helper circle and path are erased afterwards.
    ''' </summary>
    Public Sub crtaj_luk(dimenzija_luka As Double, tocka_ins As Point3d, vector_1 As Point3d, vector_2 As Point3d, S_or_E_1 As String, S_or_E_2 As String, duljina1 As Double, duljina2 As Double, leyer_j As String)

        Dim rX1 As Double = dimenzija_luka
        Dim rX2 As Double = dimenzija_luka
        Dim tocka_ins_kruznicom As Point3d = tocka_ins
        Dim F1 As Double = 1.0
        Dim F2 As Double = 1.0
        Dim F3 As Double
        Dim F4 As Double
        Dim tocka1_sgmt1 As Point3d
        Dim tocka2_sgmt1 As Point3d
        Dim tocka1_sgmt2 As Point3d
        Dim tocka2_sgmt2 As Point3d


        ' "S" reverses the leg so that it points back along its vector; any other value, including
        ' empty or Nothing, keeps the vector's own direction.
        If S_or_E_1 = "S" Then
            'tocka umetanja luka
            F1 = -1
        Else
            F1 = 1
        End If

        If S_or_E_2 = "S" Then
            'tocka umetanja luka
            F2 = -1
        Else
            F2 = 1
        End If

        'tocka 1 i 2 prveg segmenta
        'racunanje duljine neznako duzi tj. obloge
        F3 = duljina1 * 0.7 / (rX1 * 2)
        ' The legs are shortened by the factor F = duljina*0.7/(2*radius). For example, radius 0.5
        ' and duljina1 10 give F3 = 7, so a vector (7,0,0) becomes (1,0,0). Both factors use rX1,
        ' and a zero duljina or radius makes F zero or infinite, so the computed points become
        ' non-finite.
        F4 = duljina2 * 0.7 / (rX1 * 2)

        'racunanje za prvu obe tocke i drugu i treciu tocku
        vector_1 = New Point3d(vector_1.X * (1 / F3), vector_1.Y * (1 / F3), vector_1.Z * (1 / F3))
        ' The parameters are reassigned only locally; being ByVal, the caller's points are not
        ' changed.
        vector_2 = New Point3d(vector_2.X * (1 / F4), vector_2.Y * (1 / F4), vector_2.Z * (1 / F4))

        ' The near points lie one scaled vector from the insertion point. In the example above
        ' with "S", tocka1_sgmt1 is tocka_ins minus (1,0,0).
        tocka1_sgmt1 = New Point3d(tocka_ins.X + vector_1.X * F1, tocka_ins.Y + vector_1.Y * F1, tocka_ins.Z + vector_1.Z * F1)
        tocka1_sgmt2 = New Point3d(tocka_ins.X + vector_2.X * F2, tocka_ins.Y + vector_2.Y * F2, tocka_ins.Z + vector_2.Z * F2)

        ' The far points lie 1.5 scaled vectors out, so each leg of the path is 1.5 scaled vectors
        ' long: 1.5 units in the example.
        tocka2_sgmt1 = New Point3d(tocka_ins.X + vector_1.X * 1.5 * F1, tocka_ins.Y + vector_1.Y * 1.5 * F1, tocka_ins.Z + vector_1.Z * 1.5 * F1)
        tocka2_sgmt2 = New Point3d(tocka_ins.X + vector_2.X * 1.5 * F2, tocka_ins.Y + vector_2.Y * 1.5 * F2, tocka_ins.Z + vector_2.Z * 1.5 * F2)

        'podaci solida

        Dim acDoc As Bricscad.ApplicationServices.Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acDocEd As Bricscad.EditorInput.Editor = acDoc.Editor
        Dim acCurDb As Database = acDoc.Database

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction

            Try

                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = acTrans.GetObject(acCurDb.CurrentSpaceId, OpenMode.ForWrite)

                ' iz 3 tocke napravi se jedan segment od dva luka
                Dim arrPts() As Point3d = {tocka2_sgmt1, tocka1_sgmt1, tocka_ins, tocka1_sgmt2, tocka2_sgmt2}
                ' The order far1, near1, corner, near2, far2 makes the path run from the end of
                ' leg 1 through the corner to the end of leg 2. The sweep starts at far1, so that
                ' is where the circle must sit.
                Dim pts As New Point3dCollection(arrPts)
                Dim pline As New Polyline3d()
                acBlkTblRec.AppendEntity(pline)
                acTrans.AddNewlyCreatedDBObject(pline, True)

                For Each pt As Point3d In pts

                    Dim plineVertex As New PolylineVertex3d(pt)
                    pline.AppendVertex(plineVertex)
                    acTrans.AddNewlyCreatedDBObject(plineVertex, True)

                Next

                ' Spline fitting rounds the sharp corner at tocka_ins into a smooth curve through
                ' the vertices, so the swept solid bends instead of kinking.
                pline.SplineFit()


                Dim acCirc1 As New Circle
                acCirc1.SetDatabaseDefaults(acCurDb)
                ' The profile is centred on the path's first vertex, matching the sweep base point
                ' set below.
                acCirc1.Center = tocka2_sgmt1
                acCirc1.Radius = rX2

                acCirc1.Visible = True
                acBlkTblRec.AppendEntity(acCirc1)
                acTrans.AddNewlyCreatedDBObject(acCirc1, True)

                Dim acEnt1 As ObjectId = acCirc1.ObjectId
                Dim acEnt2 As ObjectId = pline.ObjectId

                Using acTransSweep As Transaction = acCurDb.TransactionManager.StartTransaction

                    ' Any sweep failure is reported on the command line. No solid is added, but the outer transaction
                    ' still erases the helpers and commits, so the drawing is left unchanged.
                    Try
                        Dim acEntToSweep As Teigha.DatabaseServices.Entity
                        Dim acSweepPath As Teigha.DatabaseServices.Curve
                        acEntToSweep = TryCast(acTransSweep.GetObject(acEnt1, OpenMode.ForRead), Teigha.DatabaseServices.Entity)
                        acSweepPath = TryCast(acTransSweep.GetObject(acEnt2, OpenMode.ForRead), Teigha.DatabaseServices.Curve)

                        If (acEntToSweep Is Nothing OrElse acSweepPath Is Nothing) Then
                            acDocEd.WriteMessage(vbLf & "Problem opening the selected entities.")
                            ' Leaving here skips both commits, so the outer transaction is aborted
                            ' on disposal and the helper circle and path are discarded as well.
                            Exit Sub
                        End If

                        ' Build our SweepOptions object
                        Dim acSweepBuilder As New SweepOptionsBuilder()

                        ' Set the required options property/ies
                        ' (all other options have default vals)

                        acSweepBuilder.Align = Teigha.DatabaseServices.SweepOptionsAlignOption.AlignSweepEntityToPath
                        ' Align to path plus this base point puts the circle's centre on the path
                        ' start and turns it perpendicular to the path before sweeping; Bank lets
                        ' the profile rotate with the curve's twist.
                        acSweepBuilder.BasePoint = acSweepPath.StartPoint
                        acSweepBuilder.Bank = True
                        ' Try to sweep the Circle along the Polyline
                        Dim acSolid As New Teigha.DatabaseServices.Solid3d()
                        ' CreateSweptSolid throws on geometry it cannot sweep, such as a path that
                        ' folds back within the radius; the catch below reports it.
                        acSolid.CreateSweptSolid(acEntToSweep, acSweepPath, acSweepBuilder.ToSweepOptions)

                        Dim acBTbl As Teigha.DatabaseServices.BlockTable = acTransSweep.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
                        ' The solid always goes to model space, while the helpers were added to
                        ' the current space, so the two differ when a layout is active.
                        Dim acBTblRec As Teigha.DatabaseServices.BlockTableRecord = acTransSweep.GetObject(acBTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        acBTblRec.AppendEntity(acSolid)
                        acTransSweep.AddNewlyCreatedDBObject(acSolid, True)

                        ' The solid must already be in the database with its ObjectId before it
                        ' can be reopened for write in the nested transaction.
                        izmjena_lejer_solida(acSolid.ObjectId, leyer_j)

                        acTransSweep.Commit()
                    Catch exSweep As System.Exception
                        acDocEd.WriteMessage(vbLf & exSweep.Message)
                    End Try
                End Using


                ' The helpers are erased whether or not the sweep succeeded, leaving only the
                ' solid, if any.
                acCirc1.Erase()
                pline.Erase()
                ' If a Teigha.Runtime.Exception is thrown before this commit, the empty catch
                ' swallows it and the Using block aborts the transaction, so the drawing is left
                ' unchanged and nothing is reported.
                acTrans.Commit()


            Catch ex As Teigha.Runtime.Exception

            Finally

            End Try

        End Using


    End Sub

End Module
