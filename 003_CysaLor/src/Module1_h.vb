' Keeps program-wide state as public module fields: pipe-sizing settings, lists of names, numbers
' and points, strings for the current pipe, and angle constants in radians. The module has no
' methods, so any code in the project can read or overwrite these values, and what they hold
' depends on the order in which other routines assign them.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Math
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Drawing.Imaging
Imports Microsoft.Office.Interop
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Windows
Imports ESSCAD
Partial Module Module1_h
    Public nod_root1 As New List(Of String)
    Public NOD_ime As New List(Of String)
    Public NOD_STRING As New List(Of String)
    Public NOD_ROOT As New List(Of String)
    Public NOD_LEVEL As New List(Of String)
    Public GLOBAL_DEB_STJENKE_F2 As String
    ''' <summary>
    ''' Created once, the first time the module is accessed, so every caller shares the same
    ''' Form_pos instance.
    ''' </summary>
    Public frm_HP As New Form_pos
    ''' <summary>Set by H_OB_SAN (SymeVo): step 1 only stores the stormwater settings, and the
    ''' sanitary step sizes the combined channel with both flows.</summary>
    Public mjesovita As Boolean
    ''' <summary>
    ''' Until something assigns them, these numeric settings hold 0, matching Visual Basic defaults
    ''' for Double and Integer.
    ''' </summary>
    Public MINIMALNI_PROFIL_CIJEVI_POCETNI As Double
    Public MINIMALNI_PROFIL_CIJEVI As Double
    Public ISPUNJENOST_PROFILA As Double
    Public KORISITI_AUTOMATSKO_DIMENZIONIRANJE As Integer
    Public gornja_granica As Integer
    Public tip_proracuna As Integer
    ''' <summary>
    ''' This is the only setting here with an initial value; the other strings start as Nothing.
    ''' </summary>
    Public VRSTA_PRORACUNA_OBORINSKA As String = "RACIONALNA_METODA"
    ''' <summary>
    ''' Point3d is a structure, so this defaults to the origin (0,0,0) rather than Nothing.
    ''' </summary>
    Public VRATI_TOCKU_ISKOPA As Point3d
    Public IDENTIFIKATOR_ISKOP As Integer

    ''' <summary>
    ''' Nothing here keeps these three lists the same length.
    ''' </summary>
    Public ODNOS_Q As New List(Of Double)
    Public ODNOS_V As New List(Of Double)
    Public ODNOS_H As New List(Of Double)

    Public BR_PON As Integer

    Public LISTA_BROJEVA As New List(Of String)
    Public LISTA_IMENA As New List(Of String)
    Public LISTA_TIPA As New List(Of String)
    ''' <summary>
    ''' Names and points of shafts are kept in separate lists, and nothing here keeps their counts
    ''' equal.
    ''' </summary>
    Public LISTA_IMENA_OKNA As New List(Of String)
    Public LISTA_IMENA_OKNA_IMENA As New List(Of String)
    Public LISTA_TOCAKA_OKNA As New List(Of Point3d)

    ''' <summary>
    ''' Radian values rounded to ten decimals, e.g. kut270 = 3 × 1.5707963268 = 4.7123889804. They
    ''' are fields, not Const, so they can be reassigned at run time.
    ''' </summary>
    Public kut270 As Double = 4.7123889804
    Public kut180 As Double = 3.1415926536
    Public kut90 As Double = 1.5707963268
    Public kut0 As Double = 0.0
    Public kut45 As Double = 0.7853981634
    Public kut360 As Double = 6.2831853072
    Public kut225 As Double = 3.926990817
    Public kut135 As Double = 2.3561944902
    Public kut315 As Double = 5.4977871438

    Public broj_zaglavlja_PUBLIC As Integer
    Public PROMJENA_CELIJE As Integer

    Public GLOBAL_MATERIJAL_CIJEVI_C As String
    Public GLOBAL_DN As String
    Public GLOBAL_PAD_CIJEVI As String
    Public GLOBAL_PODACI_PRORACUNA As String
    Public GLOBAL_DULJINA_CIJEVI As String
    Public GLOBAL_NAZIV_OKNA As String
    Public GLOBAL_OIB_CIJEVI As String
    Public GLOBAL_DN_ID_CIJEVI As String
    Public Lista_Oib_cijevi_f2 As New List(Of String)
    Public Lista_ID_OD_cijevi_f2 As New List(Of String)
    Public Lista_MAT_cijevi_f2 As New List(Of String)
    Public Lista_debljina_stjenke_f2 As New List(Of String)
    Public NOD_str As String
    Public H_INTENZITET_OB As Double
    Public H_HRAPAVOST As Double
    Public H_N As Double
    Public H_min_brzina As Double
    Public H_max_brzina As Double
    Public GLOBAL_DEBLJINA_STJENKE As String
    Public ZOOM1 As Point3d
    Public ZOOM2 As Point3d

    Public OIBOVI_CIJEVI_1 As New List(Of String)

End Module
