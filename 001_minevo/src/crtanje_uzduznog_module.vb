' Holds only public module-level fields with no methods, so each value is one program-wide
' variable that any project code can read or write without qualification. Until code assigns them,
' numbers start at zero, Booleans at False, Strings at Nothing and Point3d values at the origin.
Imports Teigha.Runtime
Imports BrxMgd = Bricscad.ApplicationServices
Imports TD = Teigha.DatabaseServices
Imports TG = Teigha.Geometry
Imports TColor = Teigha.Colors
Imports System.Math
Imports minevo.js_komanda_module

Partial Module crtanje_uzduznog_module
    Public list2_count_za_iskop As Integer
    Public copy_ident As Integer
    Public prava_visina As Double
    ''' <summary>
    ''' Starts as False, so code that reads it before any assignment takes the False branch.
    ''' </summary>
    Public TEKST_STACIONAZE As Boolean
    Public ident_stac_2 As Integer
    Public ident_stac_1 As Integer
    Public ess_brisanje_kanala As Integer
    ''' <summary>
    ''' As a String it starts as Nothing, not as a numeric zero like skala_racunanje below.
    ''' </summary>
    Public skala_form As String
    Public d_iskopa_form As Double
    Public vrati_visinu_kota As Double
    Public uzidPointer As Integer
    Public drugi_podatak_rac_kota As String
    Public identifikator_racunanje_kota As Integer
    ''' <summary>
    ''' Point3d is a value structure, so this and the other point fields always hold a point, never
    ''' Nothing.
    ''' </summary>
    Public pozicija_racunanje_kota As TG.Point3d
    Public vrati_tocku_racunanje_kota As TG.Point3d
    Public skala_racunanje As Double
    Public pozicija_prvog As TG.Point3d
    Public brojkanala_ku As String
    Public vrati_tocku_micanje_kota As TG.Point3d
    Public identifikator_micanje_kota As Integer
    Public podatak_micanje_kota As String
    Public pozicija_micanje_kota As TG.Point3d
    Public VARIJABLA_lls As Double
    Public VARIJABLA_dls As Double
    Public VARIJABLA_dlc_X As Double
    Public VARIJABLA_dlc_Y As Double
    Public VARIJABLA_glc_X As Double
    Public VARIJABLA_glc_Y As Double
    Public VARIJABLA_t1_X As Double
    Public VARIJABLA_t1_Y As Double
    Public VARIJABLA_t2_X As Double
    Public VARIJABLA_t2_Y As Double
    Public SKALA_MICANJE As Double
    Public vrati_pad_micanje_kota As Double
    Public tocka_pointera_GLOBAL As TG.Point3d
    Public VISINA_KOTE_P_GLOBAL As String
    Public VRATI_VISINU_MICANJE_KOTA As Double
    Public pokazatelj_pm As Integer
    Public c_uzduznog_br_kanala As String
    ''' <summary>
    ''' Created once when the module first initializes, and every caller shares this single form
    ''' instance.
    ''' </summary>
    Public frm_spec1 As New Forma_spec1
    Public vrati_tocku_uzduzni As TG.Point3d
    Public identifikator_uzduzni As Integer
    Public str_lejer_uzduzni As String
End Module
