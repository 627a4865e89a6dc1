' Gathers the insertion settings from the myPalette controls into module-level variables, then
' calls the drawing routine that matches the selected object name. The angle in NumericUpDown2
' becomes ROTACIJA_OBJEKTA, the radio buttons choose the strTocka letter and the RADNI_TLAK value,
' and the two list views supply IME_OBJEKTA and PROFIL_OBJEKTA. All of these are filled before any
' routine is called, and the routines take no arguments. Each category button whose
' UseVisualStyleBackColor is False unlocks its group of name comparisons. A match stores the
' routine's name in NAREDBA just before calling it.
Option Strict Off
Option Explicit On

Imports System

Imports Microsoft.VisualBasic
Imports DotNetColor = System.Drawing.Color

Partial Module FM_Module1
	
	
	''' <summary>
	''' Runs lejer first, then sets the shared state and dispatches; nothing is returned, so every
	''' result lives in module variables.
	''' </summary>
	Sub ubaci()
		lejer()
		' Exact quarter turns use the KUT90, KUT180 and KUT270 constants, and both 0 and 360 map
		' to zero, so a full turn gives no rotation.
		If myPalette.NumericUpDown2.Value = 0 Or myPalette.NumericUpDown2.Value = 360 Or myPalette.NumericUpDown2.Value = 90 Or myPalette.NumericUpDown2.Value = 180 Or myPalette.NumericUpDown2.Value = 270 Then
			If myPalette.NumericUpDown2.Value = 360 Then
				ROTACIJA_OBJEKTA = 0
			End If
			If myPalette.NumericUpDown2.Value = 0 Then
				ROTACIJA_OBJEKTA = 0
			End If
			If myPalette.NumericUpDown2.Value = 90 Then
				ROTACIJA_OBJEKTA = KUT90
			End If
			If myPalette.NumericUpDown2.Value = 180 Then
				ROTACIJA_OBJEKTA = KUT180
			End If
			If myPalette.NumericUpDown2.Value = 270 Then
				ROTACIJA_OBJEKTA = KUT270
			End If
		Else
			' Any other angle is converted from degrees to radians, e.g. 45 gives PI/180*45 ≈
			' 0.7854.
			ROTACIJA_OBJEKTA = System.Math.PI / 180 * myPalette.NumericUpDown2.Value
		End If
		
		' R is the default; the radio buttons are tested in order, so if more than one were
		' checked the last one tested would win.
		strTocka = "R"
		If myPalette.RadioButton4.Checked Then
			strTocka = "M"
		End If
		If myPalette.RadioButton5.Checked Then
			strTocka = "G"
		End If
		If myPalette.RadioButton6.Checked Then
			strTocka = "B"
		End If
		If myPalette.RadioButton7.Checked Then
			strTocka = "O"
		End If
		
		' BROJ_LW1 and BROJ_LW2 must be valid indexes into their list views, otherwise the Items
		' lookup throws before any routine runs.
		IME_OBJEKTA = myPalette.ListView1.Items(BROJ_LW1).Text
		PROFIL_OBJEKTA = myPalette.ListView2.Items(BROJ_LW2).Text
		
		' Defaults to 10 when no pressure button is checked; RadioButton8 takes the custom value
		' from NumericUpDown1 through its string form, relying on implicit conversion under Option
		' Strict Off.
		RADNI_TLAK = 10
		If myPalette.RadioButton1.Checked Then
			RADNI_TLAK = 10
		End If
		If myPalette.RadioButton2.Checked Then
			RADNI_TLAK = 16
		End If
		If myPalette.RadioButton8.Checked Then
			RADNI_TLAK = myPalette.NumericUpDown1.Value.ToString
		End If
		
		'UBACI ALATI  ---------------------------------------------------------------
		If (Not myPalette.Button1.UseVisualStyleBackColor) Then
			' Names must match exactly; an unmatched name calls nothing and leaves NAREDBA as it
			' was.
			If (IME_OBJEKTA = "EV zasun") Then
				NAREDBA = "EV_ZASUN" : EV_ZASUN()
			End If
			If (IME_OBJEKTA = "EVO zasun") Then
				NAREDBA = "EVO_ZASUN" : EVO_ZASUN()
			End If
			If (IME_OBJEKTA = "Okrugli zasun") Then
				NAREDBA = "OKRUGLI_ZASUN" : OKRUGLI_ZASUN()
			End If
			If (IME_OBJEKTA = "Ovalni zasun") Then
				NAREDBA = "OVALNI_ZASUN" : OVALNI_ZASUN()
			End If
			If (IME_OBJEKTA = "Plosnati zasun") Then
				NAREDBA = "PLOSNATI_ZASUN" : PLOSNATI_ZASUN()
			End If
		End If
		
		' Each group is tested on its own, so when several buttons are unlocked, each of their
		' groups is checked against the same name.
		If (Not myPalette.Button2.UseVisualStyleBackColor) Then
			If (IME_OBJEKTA = "Leptirasti zatvarac") Then
				NAREDBA = "LEPTIRASTI_ZATVARAC" : LEPTIRASTI_ZATVARAC()
			End If
			If (IME_OBJEKTA = "Nepovratni ventil") Then
				NAREDBA = "NEPOVRATNI_VENTIL" : NEPOVRATNI_VENTIL()
			End If
			If (IME_OBJEKTA = "Povratni ventil") Then
				NAREDBA = "POVRATNI_VENTIL" : POVRATNI_VENTIL()
			End If
		End If
		
		If (Not myPalette.Button4.UseVisualStyleBackColor) Then
			If (IME_OBJEKTA = "Nadzemni hidrant") Then
				NAREDBA = "NADZEMNI_HIDRANT" : NADZEMNI_HIDRANT()
			End If
			If (IME_OBJEKTA = "Podzemni hidrant") Then
				NAREDBA = "PODZEMNI_HIDRANT" : PODZEMNI_HIDRANT()
			End If
		End If
		
		
		
		'UBACI PE FITINGE  ------------------------------------------------------
		If (Not myPalette.Button3.UseVisualStyleBackColor) Then
			' PE fittings are dispatched only while Button3 is unlocked.
			If (IME_OBJEKTA = "Elektrospojnica") Then
				NAREDBA = "ELEKTROSPOJNICA" : ELEKTROSPOJNICA()
			End If
			If (IME_OBJEKTA = "PE Luk 45") Then
				NAREDBA = "PE_LUK_45" : PE_LUK_45()
			End If
			If (IME_OBJEKTA = "PE Luk 90") Then
				NAREDBA = "PE_LUK_90" : PE_LUK_90()
			End If
			If (IME_OBJEKTA = "PE Redukcija") Then
				NAREDBA = "PE_REDUKCIJA" : PE_REDUKCIJA()
			End If
			If (IME_OBJEKTA = "PE T komad") Then
				NAREDBA = "PE_T_KOMAD" : PE_T_KOMAD()
			End If
			If (IME_OBJEKTA = "PE Tuljak") Then
				NAREDBA = "PE_TULJAK" : PE_TULJAK()
			End If
			If (IME_OBJEKTA = "PE Tuljak s prirubnicom") Then
				NAREDBA = "PE_TULJAK_S_PRIRUBNICOM" : PE_TULJAK_S_PRIRUBNICOM()
			End If
			If (IME_OBJEKTA = "Prirubnica") Then
				NAREDBA = "PRIRUBNICA" : PRIRUBNICA()
			End If
		End If
		
		'UBACI F FITINGE  ------------------------------------------------------
		
		If (Not myPalette.Button5.UseVisualStyleBackColor) Then
			
			' ALK appears both here and in the M group; here it runs ALK1, and if Button5 and
			' Button6 are both unlocked, ALK1 and then ALK2 both run.
			If (IME_OBJEKTA = "ALK") Then
				NAREDBA = "ALK1" : ALK1()
			End If
			If (IME_OBJEKTA = "F komad") Then
				NAREDBA = "F_KOMAD" : F_KOMAD()
			End If
			If (IME_OBJEKTA = "FF komad") Then
				NAREDBA = "FF_KOMAD" : FF_KOMAD()
			End If
			If (IME_OBJEKTA = "FFK 45 komad") Then
				NAREDBA = "FFK_45_KOMAD" : FFK_45_KOMAD()
			End If
			If (IME_OBJEKTA = "FFK 11 komad") Then
				NAREDBA = "FFK_11_KOMAD" : FFK_11_KOMAD()
			End If
			If (IME_OBJEKTA = "FFK 22 komad") Then
				NAREDBA = "FFK_22_KOMAD" : FFK_22_KOMAD()
			End If
			If (IME_OBJEKTA = "FFK 30 komad") Then
				NAREDBA = "FFK_30_KOMAD" : FFK_30_KOMAD()
			End If
			If (IME_OBJEKTA = "FFR komad") Then
				NAREDBA = "FFR_KOMAD" : FFR_KOMAD()
			End If
			If (IME_OBJEKTA = "Q komad") Then
				NAREDBA = "Q_KOMAD" : Q_KOMAD()
			End If
			If (IME_OBJEKTA = "N komad") Then
				NAREDBA = "N_KOMAD" : N_KOMAD()
			End If
			If (IME_OBJEKTA = "T komad") Then
				NAREDBA = "T_KOMAD" : T_KOMAD()
			End If
			If (IME_OBJEKTA = "TT komad") Then
				NAREDBA = "TT_KOMAD" : TT_KOMAD()
			End If
			
		End If
		
		'UBACI M FITINGE  ------------------------------------------------------
		
		If (Not myPalette.Button6.UseVisualStyleBackColor) Then
			
			' The same ALK name as in the F group is sent to ALK2 here.
			If (IME_OBJEKTA = "ALK") Then
				NAREDBA = "ALK2" : ALK2()
			End If
			If (IME_OBJEKTA = "E komad") Then
				NAREDBA = "E_KOMAD" : E_KOMAD()
			End If
			If (IME_OBJEKTA = "MMA komad") Then
				NAREDBA = "MMA_KOMAD" : MMA_KOMAD()
			End If
			If (IME_OBJEKTA = "MMB komad") Then
				NAREDBA = "MMB_KOMAD" : MMB_KOMAD()
			End If
			If (IME_OBJEKTA = "MMK 11 komad") Then
				NAREDBA = "MMK_11_KOMAD" : MMK_11_KOMAD()
			End If
			If (IME_OBJEKTA = "MMK 22 komad") Then
				NAREDBA = "MMK_22_KOMAD" : MMK_22_KOMAD()
			End If
			If (IME_OBJEKTA = "MMK 30 komad") Then
				NAREDBA = "MMK_30_KOMAD" : MMK_30_KOMAD()
			End If
			If (IME_OBJEKTA = "MMK 45 komad") Then
				NAREDBA = "MMK_45_KOMAD" : MMK_45_KOMAD()
			End If
			If (IME_OBJEKTA = "MMQ komad") Then
				NAREDBA = "MMQ_KOMAD" : MMQ_KOMAD()
			End If
			If (IME_OBJEKTA = "MMR komad") Then
				NAREDBA = "MMR_KOMAD" : MMR_KOMAD()
			End If
			If (IME_OBJEKTA = "U komad") Then
				NAREDBA = "U_KOMAD" : U_KOMAD()
			End If
			If (IME_OBJEKTA = "UEM komad") Then
				NAREDBA = "UEM_KOMAD" : UEM_KOMAD()
			End If
			' Cijev can only be reached while Button6 is unlocked.
			If (IME_OBJEKTA = "Cijev") Then
				NAREDBA = "CIJEV" : CIJEV()
			End If
			
		End If
		
	End Sub

End Module
