' Lets the user drag out a second level point in BricsCAD while a line is previewed from a first
' point, and works out the slope percentage and height between the two points. StartJig runs
' Editor.Drag, which keeps calling Sampler to take the cursor point and WorldDraw to redraw and
' recompute. The results go into shared module-level variables rather than return values, along
' with a flag that tells callers whether a point was accepted. The mode string picks a four-sided
' marker for KN or a circle marker for KU.
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports ess_v20_1.CADAplication
Imports Teigha.Geometry
Imports Teigha.GraphicsInterface



Public Class racunanje_kota_draw_jig
   Inherits DrawJig

   Private BasePt As Point3d
   Private myPR As PromptPointResult

   Public Function StartJig() As PromptPointResult
       Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

       myPR = ed.Drag(Me)

       ' The body runs once. An OK result returns with the flag set to 1, and any other status
       ' ends the loop and sets the flag to 0.
       Do
           If myPR.Status = PromptStatus.OK Then
               identifikator_racunanje_kota = 1
               Return myPR
           End If
       Loop While myPR.Status = PromptStatus.OK

       identifikator_racunanje_kota = 0

       Return myPR
   End Function


   Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
       Return tocka_jiga(prompts, "Druga kota :", BasePt, vrati_tocku_racunanje_kota)
   End Function

   Protected Overrides Function WorldDraw(ByVal draw As WorldDraw) As Boolean

       draw.Geometry.WorldLine(pozicija_prvog, vrati_tocku_racunanje_kota)
       Dim base As Double
       Dim duzina As Double
       Dim bs As Point3d
       Dim levi_gore As Point3d
       Dim desni_gore As Point3d
       Dim strelica_1 As Point3d
       Dim strelica_2 As Point3d
       Dim pad As String
       Dim bs_ku As Point3d
       Dim pad_ku As String


       If drugi_podatak_rac_kota = "KN" Then

           bs = New Point3d(pozicija_racunanje_kota.X, BasePt.Y, 0)
           levi_gore = PolarPoint(bs, 3.14159265, 0.1)
           desni_gore = PolarPoint(levi_gore, 0, 0.2)
           strelica_1 = PolarPoint(desni_gore, 4.71238898, 0.25)
           strelica_2 = PolarPoint(strelica_1, 3.14159265, 0.2)

           draw.Geometry.WorldLine(levi_gore, desni_gore)
           draw.Geometry.WorldLine(desni_gore, strelica_1)
           draw.Geometry.WorldLine(strelica_1, strelica_2)
           draw.Geometry.WorldLine(strelica_2, levi_gore)
           ' Slope is the vertical rise over the scaled horizontal run, as a percent. A run of 10
           ' at scale 1 with a rise of 0.5 gives 5.
           base = Math.Abs((vrati_tocku_racunanje_kota.X - pozicija_prvog.X) * skala_racunanje)
           pad = Math.Round(100 * ((vrati_tocku_racunanje_kota.Y - pozicija_prvog.Y) / base), round_posto)
           vrati_pad_micanje_kota = pad
           ' The sign turns when the second point is nearer in X to the reference point than the
           ' first point is. The flip flag "1" then inverts it again.
           If Math.Abs(vrati_tocku_racunanje_kota.X - tocka_pointera_GLOBAL.X) < Math.Abs(pozicija_prvog.X - tocka_pointera_GLOBAL.X) Then
               vrati_pad_micanje_kota = (pad) * -1
           End If
           If FLIP_UZDUZNI_PUBLIC = "1" Then
               vrati_pad_micanje_kota = vrati_pad_micanje_kota * -1
           End If
           ' Height is measured from the reference point's Y and offset by VISINA_KOTE_P_GLOBAL.
           VRATI_VISINU_MICANJE_KOTA = vrati_tocku_racunanje_kota.Y - tocka_pointera_GLOBAL.Y + VISINA_KOTE_P_GLOBAL

       End If


       If drugi_podatak_rac_kota = "KU" Then

           bs_ku = New Point3d(pozicija_racunanje_kota.X, BasePt.Y, 0)

           draw.Geometry.Circle(bs_ku, 0.06, Vector3d.ZAxis)
           duzina = Math.Abs((vrati_tocku_racunanje_kota.X - pozicija_prvog.X) * skala_racunanje)
           ' Both the rise and the distance comparison are reversed here. For the same points this
           ' gives the same signed slope as KN, unless both points are equally far from the
           ' reference.
           pad_ku = Math.Round(100 * ((pozicija_prvog.Y - vrati_tocku_racunanje_kota.Y) / duzina), round_posto)
           vrati_pad_micanje_kota = pad_ku
           If Math.Abs(vrati_tocku_racunanje_kota.X - tocka_pointera_GLOBAL.X) > Math.Abs(pozicija_prvog.X - tocka_pointera_GLOBAL.X) Then
               vrati_pad_micanje_kota = (pad_ku) * -1
           End If
           If FLIP_UZDUZNI_PUBLIC = "1" Then
               vrati_pad_micanje_kota = vrati_pad_micanje_kota * -1
           End If
           VRATI_VISINU_MICANJE_KOTA = vrati_tocku_racunanje_kota.Y - tocka_pointera_GLOBAL.Y + VISINA_KOTE_P_GLOBAL

       End If

       Return True

   End Function
End Class
