Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The sanitary settings Form_pos stores for Form_h1; the settings shared with the stormwater
''' sizing (ODNOS_*, H_HRAPAVOST, velocities, minimum profile, fill) are CysaLor's Module1_h.
''' </summary>
Module Module1_s
    Public koeficijent_neravnomjernosti As Double
    Public koeficijent_neravnomjernosti_ident As Integer
    Public koeficijent_neravnomjernosti_IND As Double
    Public BROJ_STAN_IDENT As Integer
    Public POSTOTAK_TUDE_VODE_IDENT As Integer
    Public H_POSTOTAK_TUDE_VODE As Double
    Public H_BROJ_STANOVNIKA As Double
    Public H_GUSTOCA_ST As Double
    Public H_SPEC_POTROSNJA As Double
    Public H_spec_dot_tude_vode As Double
    ''' <summary>
    ''' The one step-1 dialog; its buttons hide it, so it keeps its values between runs.
    ''' </summary>
    Public frm_HS As New Form_pos
End Module

''' <summary>
''' The start of the sanitary sizing: H_SAN (the command of 001's palette button with the h_san
''' image) shows step 1.
''' </summary>
Public Class Naredbe_s

    <CommandMethod("H_SAN")>
    Public Shared Sub H_SAN()
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm_HS)
    End Sub

    ''' <summary>
    ''' Combined sewer (the palette's h_ob_san): CysaLor's step 1 stores the stormwater settings,
    ''' then the sanitary steps size the channel with both flows (Form_h1). Zatvori in step 1
    ''' clears mjesovita and ends it there.
    ''' </summary>
    <CommandMethod("H_OB_SAN")>
    Public Shared Sub H_OB_SAN()
        mjesovita = True
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm_HP)
        If mjesovita Then Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm_HS)
        mjesovita = False
    End Sub

End Class
