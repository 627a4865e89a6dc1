' Draws where two pipe lines cross onto each line's longitudinal profile, all inside one
' transaction. Each picked Line's "ESScad" XData is read into positional string fields, and their
' decimal separators are changed to match the current culture. A picked crossing point then feeds
' helper lookups in Module2 and crtanje_uzduznog_module, which give chainages, positions and
' levels for two identifiers per line. From these the code derives the crossing chainage and
' interpolated levels. For every ESSO_POINTER block that anchors a line's profile, it adds the
' other pipe's section ellipses, a guide line, a size label and a chainage label. The transaction
' commits only after both passes finish, so any early exit discards everything drawn in the run.
Imports Teigha.DatabaseServices
Imports Newtonsoft.Json
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports System.Management
Imports System.Security.Cryptography
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports Teigha.Geometry
Partial Module Module2
	''' <summary>
	''' Asks for two pipe lines and their crossing point, then on each pipe's longitudinal profile
	''' draws the other pipe: its cross-section, a guide line, a size label and a chainage label.
	''' Both lines must carry ElneVo XData.
	''' </summary>
	Sub inst2_uzduzni()
		' These fields receive XData entries 1 to 30 of the first picked line, in that order. Any
		' entry missing from a short XData list keeps the default "0", which later makes size and
		' offset arithmetic come out as zero.
		Dim pprom1 As String = "0"
		Dim pprom01 As String = "0"
		Dim pprom02 As String = "0"
		Dim pprom2 As String = "0"
		Dim prikljucak1 As String = "0"
		Dim pduzina As String = "0"
		Dim pprom00 As String = "0"
		Dim elm1 As String = "0"
		Dim pelm1 As String = "0"
		Dim pveza As String = "0"
		Dim elm2 As String = "0"
		Dim pmaterijal As String = "0"
		Dim pzahtev1 As String = "0"
		Dim pzahtev As String = "0"
		Dim ppravac As String = "0"
		Dim pprojekt As String = "0"
		Dim pkat As String = "0"
		Dim pkat2 As String = "0"
		Dim peLevel As String = "0"
		Dim pkoordinate As String = "0"
		Dim ppolje21 As String = "0"
		Dim ppolje22 As String = "0"
		Dim ppolje23 As String = "0"
		Dim ppolje24 As String = "0"
		Dim ppolje25 As String = "0"
		Dim ppolje26 As String = "0"
		Dim ppolje27 As String = "0"
		Dim ppolje28 As String = "0"
		Dim peTyp As String = "0"
		Dim pjetermo As String = "0"

		' The same 30 positional fields with the suffix _1 hold the second picked line's XData, so
		' each block of code below reads one set or the other depending on which profile it draws.
		Dim pprom1_1 As String = "0"
		Dim pprom01_1 As String = "0"
		Dim pprom02_1 As String = "0"
		Dim pprom2_1 As String = "0"
		Dim prikljucak1_1 As String = "0"
		Dim pduzina_1 As String = "0"
		Dim pprom00_1 As String = "0"
		Dim elm1_1 As String = "0"
		Dim pelm1_1 As String = "0"
		Dim pveza_1 As String = "0"
		Dim elm2_1 As String = "0"
		Dim pmaterijal_1 As String = "0"
		Dim pzahtev1_1 As String = "0"
		Dim pzahtev_1 As String = "0"
		Dim ppravac_1 As String = "0"
		Dim pprojekt_1 As String = "0"
		Dim pkat_1 As String = "0"
		Dim pkat2_1 As String = "0"
		Dim peLevel_1 As String = "0"
		Dim pkoordinate_1 As String = "0"
		Dim ppolje21_1 As String = "0"
		Dim ppolje22_1 As String = "0"
		Dim ppolje23_1 As String = "0"
		Dim ppolje24_1 As String = "0"
		Dim ppolje25_1 As String = "0"
		Dim ppolje26_1 As String = "0"
		Dim ppolje27_1 As String = "0"
		Dim ppolje28_1 As String = "0"
		Dim peTyp_1 As String = "0"
		Dim pjetermo_1 As String = "0"
		'PREUZMANJE OZNACENE CIJEVI
		Dim mydwg = Application.DocumentManager.MdiActiveDocument
		' The database supplies the block table, the RegApp table and the UCS axes used for the
		' ellipse normal, and every new entity below is created in it.
		Dim mdb As Database = mydwg.Database
		Dim objPromptOptions As PromptEntityOptions = New PromptEntityOptions("" & vbLf & "Oznacite cijev:")
		Dim ed As Editor = mydwg.Editor
		objPromptOptions.SetRejectMessage("Niste oznacili dobar objekat:" & vbNewLine)
		' Passing True as the second argument accepts only the exact Line class, not types derived
		' from it, and anything else shows the reject message and prompts again.
		objPromptOptions.AddAllowedClass(GetType(Line), True)
		' The result is held as Object, so status and objectid below are resolved by late binding
		' at run time.
		Dim EntRes As Object = ed.GetEntity(objPromptOptions)
		Select Case EntRes.status
			Case PromptStatus.OK
				Dim objPromptOptions2 As PromptEntityOptions = New PromptEntityOptions("" & vbLf & "Oznacite cijev:")
				Dim ed2 As Editor = mydwg.Editor
				objPromptOptions2.SetRejectMessage("Niste oznacili dobar objekat:" & vbNewLine)
				objPromptOptions2.AddAllowedClass(GetType(Line), True)
				Dim EntRes2 As Object = ed2.GetEntity(objPromptOptions2)

				' Only when both picks return OK does any drawing start, and a cancelled or failed
				' second pick leaves the drawing untouched.
				Select Case EntRes2.status
					Case PromptStatus.OK
						' One transaction covers both profile passes, so the new entities become
						' permanent together or not at all.
						Using tr As Transaction = mdb.TransactionManager.StartTransaction()
							Dim bt As BlockTable = DirectCast(tr.GetObject(mdb.BlockTableId, OpenMode.ForRead), BlockTable)
							' Model space is opened for write because every ellipse, line and text
							' created below is appended to it.
							Dim btr As BlockTableRecord = DirectCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
							' ObjectId.GetObject opens the entities through the transaction just
							' started, which is the top transaction, so they close with it.
							Dim ent As Entity = EntRes.objectid.getobject(OpenMode.ForWrite)
							Dim ent2 As Entity = EntRes2.objectid.getobject(OpenMode.ForWrite)
							Dim line1 As Line
							Dim line2 As Line
							If TypeOf ent Is Line Then
								If TypeOf ent2 Is Line Then
									line1 = ent
									line2 = ent2
									If TypeOf ent Is BlockReference Or TypeOf ent Is Line Then
										' If the "ESScad" application name is not registered yet,
										' it is added here inside the transaction, and the new
										' record is kept only if the transaction commits.
										Dim regTable As RegAppTable = DirectCast((tr.GetObject(mdb.RegAppTableId, OpenMode.ForRead)), RegAppTable)
										If Not regTable.Has("ESScad") Then
											regTable.UpgradeOpen()
											Dim newRegTable As New RegAppTableRecord
											newRegTable.Name = "ESScad"
											regTable.Add(newRegTable)
											tr.AddNewlyCreatedDBObject(newRegTable, True)
										End If
										' i1 counts TypedValue entries. Entry 0 returned by
										' GetXDataForApplication is the application name, so the
										' fields start at index 1.
										Dim i1 As Integer = 0
										Dim resbuf1 = ent.GetXDataForApplication("ESScad")
										' A pipe without ElneVo XData ends the command silently,
										' with nothing drawn.
										If resbuf1 Is Nothing Then
											regTable.Dispose()
											tr.Dispose()
											Exit Sub
										End If
										' Entries beyond index 30 are read but ignored, and every
										' value is stored as text whatever its XData type.
										For Each typedVal As TypedValue In resbuf1
											If i1 = 1 Then pprom1 = typedVal.Value.ToString()
											If i1 = 2 Then pprom01 = typedVal.Value.ToString()
											If i1 = 3 Then pprom02 = typedVal.Value.ToString()
											If i1 = 4 Then pprom2 = typedVal.Value.ToString()
											If i1 = 5 Then prikljucak1 = typedVal.Value.ToString()
											If i1 = 6 Then pduzina = typedVal.Value.ToString()
											If i1 = 7 Then pprom00 = typedVal.Value.ToString()
											If i1 = 8 Then elm1 = typedVal.Value.ToString()
											If i1 = 9 Then pelm1 = typedVal.Value.ToString()
											If i1 = 10 Then pveza = typedVal.Value.ToString()
											If i1 = 11 Then elm2 = typedVal.Value.ToString()
											If i1 = 12 Then pmaterijal = typedVal.Value.ToString()
											If i1 = 13 Then pzahtev1 = typedVal.Value.ToString()
											If i1 = 14 Then pzahtev = typedVal.Value.ToString()
											If i1 = 15 Then ppravac = typedVal.Value.ToString()
											If i1 = 16 Then pprojekt = typedVal.Value.ToString()
											If i1 = 17 Then pkat = typedVal.Value.ToString()
											If i1 = 18 Then pkat2 = typedVal.Value.ToString()
											If i1 = 19 Then peLevel = typedVal.Value.ToString()
											If i1 = 20 Then pkoordinate = typedVal.Value.ToString()
											If i1 = 21 Then ppolje21 = typedVal.Value.ToString()
											If i1 = 22 Then ppolje22 = typedVal.Value.ToString()
											If i1 = 23 Then ppolje23 = typedVal.Value.ToString()
											If i1 = 24 Then ppolje24 = typedVal.Value.ToString()
											If i1 = 25 Then ppolje25 = typedVal.Value.ToString()
											If i1 = 26 Then ppolje26 = typedVal.Value.ToString()
											If i1 = 27 Then ppolje27 = typedVal.Value.ToString()
											If i1 = 28 Then ppolje28 = typedVal.Value.ToString()
											If i1 = 29 Then peTyp = typedVal.Value.ToString()
											If i1 = 30 Then pjetermo = typedVal.Value.ToString()
											i1 += 1
										Next
										' n5.ToString formats 0.6 with the current culture, so its
										' second character is that culture's decimal separator,
										' for example "." giving "0.6" or "," giving "0,6".
										Dim n5 As Double = 0.6
										' Rewriting separators to the current culture makes the
										' later implicit String-to-Double conversions, such as
										' prikljucak1_1 * 0.001, parse "12,5" and "12.5" alike.
										' pprom1 is left unchanged because it is passed on as a
										' lookup key, not as a number.
										If Mid(n5.ToString, 2, 1) = "." Then
											pprom01 = pprom01.Replace(",", ".")
											pprom02 = pprom02.Replace(",", ".")
											pprom2 = pprom2.Replace(",", ".")
											prikljucak1 = prikljucak1.Replace(",", ".")
											pduzina = pduzina.Replace(",", ".")
											pprom00 = pprom00.Replace(",", ".")
											elm1 = elm1.Replace(",", ".")
											pelm1 = pelm1.Replace(",", ".")
											pveza = pveza.Replace(",", ".")
											elm2 = elm2.Replace(",", ".")
											pmaterijal = pmaterijal.Replace(",", ".")
											pzahtev1 = pzahtev1.Replace(",", ".")
											pzahtev = pzahtev.Replace(",", ".")
											ppravac = ppravac.Replace(",", ".")
											pprojekt = pprojekt.Replace(",", ".")
											pkat = pkat.Replace(",", ".")
											pkat2 = pkat2.Replace(",", ".")
											peLevel = peLevel.Replace(",", ".")
											pkoordinate = pkoordinate.Replace(",", ".")
											ppolje21 = ppolje21.Replace(",", ".")
											ppolje22 = ppolje22.Replace(",", ".")
											ppolje23 = ppolje23.Replace(",", ".")
											ppolje24 = ppolje24.Replace(",", ".")
											ppolje25 = ppolje25.Replace(",", ".")
											ppolje26 = ppolje26.Replace(",", ".")
											ppolje27 = ppolje27.Replace(",", ".")
											ppolje28 = ppolje28.Replace(",", ".")
											peTyp = peTyp.Replace(",", ".")
											pjetermo = pjetermo.Replace(",", ".")
										End If
										If Mid(n5.ToString, 2, 1) = "," Then
											pprom01 = pprom01.Replace(".", ",")
											pprom02 = pprom02.Replace(".", ",")
											pprom2 = pprom2.Replace(".", ",")
											prikljucak1 = prikljucak1.Replace(".", ",")
											pduzina = pduzina.Replace(".", ",")
											pprom00 = pprom00.Replace(".", ",")
											elm1 = elm1.Replace(".", ",")
											pelm1 = pelm1.Replace(".", ",")
											pveza = pveza.Replace(".", ",")
											elm2 = elm2.Replace(".", ",")
											pmaterijal = pmaterijal.Replace(".", ",")
											pzahtev1 = pzahtev1.Replace(".", ",")
											pzahtev = pzahtev.Replace(".", ",")
											ppravac = ppravac.Replace(".", ",")
											pprojekt = pprojekt.Replace(".", ",")
											pkat = pkat.Replace(".", ",")
											pkat2 = pkat2.Replace(".", ",")
											peLevel = peLevel.Replace(".", ",")
											pkoordinate = pkoordinate.Replace(".", ",")
											ppolje21 = ppolje21.Replace(".", ",")
											ppolje22 = ppolje22.Replace(".", ",")
											ppolje23 = ppolje23.Replace(".", ",")
											ppolje24 = ppolje24.Replace(".", ",")
											ppolje25 = ppolje25.Replace(".", ",")
											ppolje26 = ppolje26.Replace(".", ",")
											ppolje27 = ppolje27.Replace(".", ",")
											ppolje28 = ppolje28.Replace(".", ",")
											peTyp = peTyp.Replace(".", ",")
											pjetermo = pjetermo.Replace(".", ",")
										End If

										' The counter is reset so the second line's XData maps
										' onto the same indices 1 to 30.
										i1 = 0
										' As with the first line, a second line without "ESScad"
										' XData ends the command with no message and nothing
										' drawn, and disposing the transaction discards any RegApp
										' record added above.
										Dim resbuf2 = ent2.GetXDataForApplication("ESScad")
										If resbuf2 Is Nothing Then
											regTable.Dispose()
											tr.Dispose()
											Exit Sub
										End If
										For Each typedVal As TypedValue In resbuf2
											If i1 = 1 Then pprom1_1 = typedVal.Value.ToString()
											If i1 = 2 Then pprom01_1 = typedVal.Value.ToString()
											If i1 = 3 Then pprom02_1 = typedVal.Value.ToString()
											If i1 = 4 Then pprom2_1 = typedVal.Value.ToString()
											If i1 = 5 Then prikljucak1_1 = typedVal.Value.ToString()
											If i1 = 6 Then pduzina_1 = typedVal.Value.ToString()
											If i1 = 7 Then pprom00_1 = typedVal.Value.ToString()
											If i1 = 8 Then elm1_1 = typedVal.Value.ToString()
											If i1 = 9 Then pelm1_1 = typedVal.Value.ToString()
											If i1 = 10 Then pveza_1 = typedVal.Value.ToString()
											If i1 = 11 Then elm2_1 = typedVal.Value.ToString()
											If i1 = 12 Then pmaterijal_1 = typedVal.Value.ToString()
											If i1 = 13 Then pzahtev1_1 = typedVal.Value.ToString()
											If i1 = 14 Then pzahtev_1 = typedVal.Value.ToString()
											If i1 = 15 Then ppravac_1 = typedVal.Value.ToString()
											If i1 = 16 Then pprojekt_1 = typedVal.Value.ToString()
											If i1 = 17 Then pkat_1 = typedVal.Value.ToString()
											If i1 = 18 Then pkat2_1 = typedVal.Value.ToString()
											If i1 = 19 Then peLevel_1 = typedVal.Value.ToString()
											If i1 = 20 Then pkoordinate_1 = typedVal.Value.ToString()
											If i1 = 21 Then ppolje21_1 = typedVal.Value.ToString()
											If i1 = 22 Then ppolje22_1 = typedVal.Value.ToString()
											If i1 = 23 Then ppolje23_1 = typedVal.Value.ToString()
											If i1 = 24 Then ppolje24_1 = typedVal.Value.ToString()
											If i1 = 25 Then ppolje25_1 = typedVal.Value.ToString()
											If i1 = 26 Then ppolje26_1 = typedVal.Value.ToString()
											If i1 = 27 Then ppolje27_1 = typedVal.Value.ToString()
											If i1 = 28 Then ppolje28_1 = typedVal.Value.ToString()
											If i1 = 29 Then peTyp_1 = typedVal.Value.ToString()
											If i1 = 30 Then pjetermo_1 = typedVal.Value.ToString()
											i1 += 1
										Next
										' The second line's fields get the same separator
										' treatment as the first line's, driven by the same
										' culture test on n5.
										If Mid(n5.ToString, 2, 1) = "." Then
											pprom01_1 = pprom01_1.Replace(",", ".")
											pprom02_1 = pprom02_1.Replace(",", ".")
											pprom2_1 = pprom2_1.Replace(",", ".")
											prikljucak1_1 = prikljucak1_1.Replace(",", ".")
											pduzina_1 = pduzina_1.Replace(",", ".")
											pprom00_1 = pprom00_1.Replace(",", ".")
											elm1_1 = elm1_1.Replace(",", ".")
											pelm1_1 = pelm1_1.Replace(",", ".")
											pveza_1 = pveza_1.Replace(",", ".")
											elm2_1 = elm2_1.Replace(",", ".")
											pmaterijal_1 = pmaterijal_1.Replace(",", ".")
											pzahtev1_1 = pzahtev1_1.Replace(",", ".")
											pzahtev_1 = pzahtev_1.Replace(",", ".")
											ppravac_1 = ppravac_1.Replace(",", ".")
											pprojekt_1 = pprojekt_1.Replace(",", ".")
											pkat_1 = pkat_1.Replace(",", ".")
											pkat2_1 = pkat2_1.Replace(",", ".")
											peLevel_1 = peLevel_1.Replace(",", ".")
											pkoordinate_1 = pkoordinate_1.Replace(",", ".")
											ppolje21_1 = ppolje21_1.Replace(",", ".")
											ppolje22_1 = ppolje22_1.Replace(",", ".")
											ppolje23_1 = ppolje23_1.Replace(",", ".")
											ppolje24_1 = ppolje24_1.Replace(",", ".")
											ppolje25_1 = ppolje25_1.Replace(",", ".")
											ppolje26_1 = ppolje26_1.Replace(",", ".")
											ppolje27_1 = ppolje27_1.Replace(",", ".")
											ppolje28_1 = ppolje28_1.Replace(",", ".")
											peTyp_1 = peTyp_1.Replace(",", ".")
											pjetermo_1 = pjetermo_1.Replace(",", ".")
										End If
										If Mid(n5.ToString, 2, 1) = "," Then
											pprom01_1 = pprom01_1.Replace(".", ",")
											pprom02_1 = pprom02_1.Replace(".", ",")
											pprom2_1 = pprom2_1.Replace(".", ",")
											prikljucak1_1 = prikljucak1_1.Replace(".", ",")
											pduzina_1 = pduzina_1.Replace(".", ",")
											pprom00_1 = pprom00_1.Replace(".", ",")
											elm1_1 = elm1_1.Replace(".", ",")
											pelm1_1 = pelm1_1.Replace(".", ",")
											pveza_1 = pveza_1.Replace(".", ",")
											elm2_1 = elm2_1.Replace(".", ",")
											pmaterijal_1 = pmaterijal_1.Replace(".", ",")
											pzahtev1_1 = pzahtev1_1.Replace(".", ",")
											pzahtev_1 = pzahtev_1.Replace(".", ",")
											ppravac_1 = ppravac_1.Replace(".", ",")
											pprojekt_1 = pprojekt_1.Replace(".", ",")
											pkat_1 = pkat_1.Replace(".", ",")
											pkat2_1 = pkat2_1.Replace(".", ",")
											peLevel_1 = peLevel_1.Replace(".", ",")
											pkoordinate_1 = pkoordinate_1.Replace(".", ",")
											ppolje21_1 = ppolje21_1.Replace(".", ",")
											ppolje22_1 = ppolje22_1.Replace(".", ",")
											ppolje23_1 = ppolje23_1.Replace(".", ",")
											ppolje24_1 = ppolje24_1.Replace(".", ",")
											ppolje25_1 = ppolje25_1.Replace(".", ",")
											ppolje26_1 = ppolje26_1.Replace(".", ",")
											ppolje27_1 = ppolje27_1.Replace(".", ",")
											ppolje28_1 = ppolje28_1.Replace(".", ",")
											peTyp_1 = peTyp_1.Replace(".", ",")
											pjetermo_1 = pjetermo_1.Replace(".", ",")
										End If
										'provjera unosa posljednje instalacije
										Dim ppp11 As Double
										' ppp11 to ppp24 hold squared coordinate differences,
										' phord1 to phord4 the resulting plan distances,
										' pokareje_oib1 to pokareje_oib4 those distances rounded
										' to two decimals, pppOK1 to pppOK4 chainages, and
										' pppoker1 to pppoker4 the levels returned by
										' vrati_kotu_uljeva_ili_izljeva.
										Dim ppp12 As Double
										Dim ppp13 As Double
										Dim ppp14 As Double
										Dim ppp21 As Double
										Dim ppp22 As Double
										Dim ppp23 As Double
										Dim ppp24 As Double
										Dim pppL1 As String
										Dim pppL2 As String
										Dim pppOK1 As Double
										Dim pppOK2 As Double
										Dim pppOK3 As Double
										Dim pppOK4 As Double
										Dim pppoker1 As Double
										Dim pppoker2 As Double
										Dim pppoker3 As Double
										Dim pppoker4 As Double
										Dim point11 As Point3d
										Dim point12 As Point3d
										Dim point21 As Point3d
										Dim point22 As Point3d
										Dim phord1 As Double
										Dim phord2 As Double
										Dim phord3 As Double
										Dim phord4 As Double
										Dim pokareje_oib1 As Double
										Dim pokareje_oib2 As Double
										Dim pokareje_oib3 As Double
										Dim pokareje_oib4 As Double

										' Primljena is the crossing point shared by both passes.
										' Every distance is measured from it to the points
										' returned for the two identifiers of each line.
										Dim Primljena As Point3d
										Dim oib_okna_prije1 As String
										Dim oib_okna_prije2 As String
										Dim oib_okna_poslije1 As String
										Dim oib_okna_poslije2 As String

										Dim pPtOpts As New PromptPointOptions("")
										pPtOpts.Message = vbLf & "Oznacite sjeciste instalacija (ili pritisnite ESC za izlaz): "
										pPtOpts.UseBasePoint = False
										Dim pPtRes As PromptPointResult = mydwg.Editor.GetPoint(pPtOpts)
										Dim pPtTacka As Point3d = pPtRes.Value
										' The picked point is flattened to Z 0, and only its X and
										' Y feed the distances. Any status but OK stops here.
										Primljena = New Point3d(pPtTacka.X, pPtTacka.Y, 0)
										If pPtRes.Status <> PromptStatus.OK Then
											tr.Dispose()
											Exit Sub
										End If

										' The layer name minus its first ten characters is the key
										' passed to the identifier lookups and matched against the
										' palette list. A layer name shorter than ten characters
										' gives Right a negative length, which raises an
										' ArgumentException.
										pppL1 = Right(line1.Layer, line1.Layer.Length - 10)
										oib_okna_prije1 = crtanje_uzduznog_module.oib_cijevi_prije(pprom1, pppL1)
										oib_okna_poslije1 = crtanje_uzduznog_module.oib_cijevi_poslije(pprom1, pppL1)

										' These are the chainages of oib_okna_prije1 and oib_okna_poslije1 on this pipe's
										' layer. The crossing's chainage is oib_okna_prije1's chainage plus
										' the plan distance from oib_okna_prije1 to the picked point.
										pppOK1 = Module2.vrati_STACIONAZu_okna(oib_okna_prije1, line1.Layer)
										pppOK2 = Module2.vrati_STACIONAZu_okna(oib_okna_poslije1, line1.Layer)

										' Only X and Y of the returned points are used for
										' distances, while Z is read below as the level at that
										' point.
										point11 = Module2.vrati_poziciju_i_kt_okna(oib_okna_prije1)
										point12 = Module2.vrati_poziciju_i_kt_okna(oib_okna_poslije1)

										' The first identifier is queried with "KU" and the second
										' with "KN", and these two levels are the ends that the
										' other profile interpolates between.
										pppoker1 = Module2.vrati_kotu_uljeva_ili_izljeva(oib_okna_prije1, line1.Layer, "KU")
										pppoker2 = Module2.vrati_kotu_uljeva_ili_izljeva(oib_okna_poslije1, line1.Layer, "KN")

										' Plan distance from the picked point to the first
										' identifier's position. For example, a position at (0,0)
										' and a pick at (12,16) give sqrt(144 + 256) = 20.
										ppp11 = Math.Pow((Primljena.X - point11.X), 2)
										ppp13 = Math.Pow((Primljena.Y - point11.Y), 2)
										phord1 = Math.Sqrt(ppp11 + ppp13)

										pokareje_oib1 = Math.Round(phord1, 2)

										ppp12 = Math.Pow((Primljena.X - point12.X), 2)
										ppp14 = Math.Pow((Primljena.Y - point12.Y), 2)

										phord2 = Math.Sqrt(ppp12 + ppp14)
										pokareje_oib2 = Math.Round(phord2, 2)

										' These levels, taken from the points returned for oib_okna_prije1 and
										' oib_okna_poslije1, set the data point on this pipe's own profile.
										Dim kota_terena_okna11 As Double = point11.Z
										Dim kota_terena_okna12 As Double = point12.Z

										' The second line goes through the same lookups, using its
										' own XData entry 1 and layer suffix.
										pppL2 = Right(line2.Layer, line2.Layer.Length - 10)
										oib_okna_prije2 = crtanje_uzduznog_module.oib_cijevi_prije(pprom1_1, pppL2)
										oib_okna_poslije2 = crtanje_uzduznog_module.oib_cijevi_poslije(pprom1_1, pppL2)

										pppOK3 = Module2.vrati_STACIONAZu_okna(oib_okna_prije2, line2.Layer)
										pppOK4 = Module2.vrati_STACIONAZu_okna(oib_okna_poslije2, line2.Layer)

										point21 = Module2.vrati_poziciju_i_kt_okna(oib_okna_prije2)
										point22 = Module2.vrati_poziciju_i_kt_okna(oib_okna_poslije2)

										pppoker3 = Module2.vrati_kotu_uljeva_ili_izljeva(oib_okna_prije2, line2.Layer, "KU")
										pppoker4 = Module2.vrati_kotu_uljeva_ili_izljeva(oib_okna_poslije2, line2.Layer, "KN")

										ppp21 = Math.Pow((Primljena.X - point21.X), 2)
										ppp23 = Math.Pow((Primljena.Y - point21.Y), 2)
										phord3 = Math.Sqrt(ppp21 + ppp23)

										pokareje_oib3 = Math.Round(phord3, 2)

										ppp22 = Math.Pow((Primljena.X - point22.X), 2)
										ppp24 = Math.Pow((Primljena.Y - point22.Y), 2)

										phord4 = Math.Sqrt(ppp22 + ppp24)
										pokareje_oib4 = Math.Round(phord4, 2)

										Dim kota_terena_okna21 As Double = point21.Z
										Dim kota_terena_okna22 As Double = point22.Z
										' Together with the test below, this accepts the crossing
										' only if it lies between the line's two chainages with a
										' tolerance of 1. With chainages 100 and 150, a forward
										' distance of 20 and a backward distance of 30 give 120 ≤
										' 151 and 120 ≥ 99, so it passes. A forward distance of 60
										' gives 160, which fails and shows the warning.
										If (pppOK1 + pokareje_oib1 <= pppOK2 + 1) Then

											If (pppOK2 - pokareje_oib2 >= pppOK1 - 1) Then
												Dim blocid As New ObjectIdCollection
												Dim sfRes As PromptSelectionResult
												' VB array bounds are inclusive, so filterType(2)
												' holds three conditions, and all three must match:
												' block name, registered application name and layer.
												Dim filterType(2) As TypedValue
												filterType(0) = New TypedValue(CInt(DxfCode.BlockName), "ESSO_POINTER")
												filterType(1) = New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), line1.Layer & "_N")
												filterType(2) = New TypedValue(CInt(DxfCode.LayerName), line1.Layer)
												Dim sf As New SelectionFilter(filterType)
												Dim ed3 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
												' SelectAll searches the whole drawing without
												' prompting. Each matching ESSO_POINTER block is a
												' profile anchor, and the code below draws at every
												' one found.
												sfRes = ed3.SelectAll(sf)
												If sfRes.Status = PromptStatus.OK Then
													Dim sSet As SelectionSet
													sSet = sfRes.Value
													blocid = New ObjectIdCollection(sSet.GetObjectIds)
													For Each objId As ObjectId In blocid
														'prolaz kroz oznake revizionih i izljeva u red, dodavanje oznaka
														Dim objec1 As Entity = tr.GetObject(objId, OpenMode.ForRead)
														Dim acResXRecord As ResultBuffer
														Dim bbr As BlockReference = DirectCast(objec1, BlockReference)
														Dim scale1 As String = "3"
														Dim scale2 As String = "0"
														Dim scale3 As String = "0.1"
														Dim scale4 As String = "1"
														Dim scale5 As String = "0"
														Dim scale6 As Integer = 8
														Dim xpot As Integer = 0
														' The anchor's own XData, registered under the layer
														' name plus "_N", supplies the profile scales. An
														' anchor without it disposes the transaction and
														' ends the command, which also discards anything
														' drawn earlier in this run.
														acResXRecord = objec1.GetXDataForApplication(line1.Layer & "_N")

														If acResXRecord Is Nothing Then
															tr.Dispose()
															Exit Sub
														End If

														' Index 2 becomes scale4, the divisor for horizontal
														' chainage, and index 5 becomes scale1, the level
														' subtracted so the profile starts at the anchor's
														' Y. These pass through CDbl and back to String
														' under the current culture, so the later CDbl calls
														' read them back consistently.
														For Each typedVal In acResXRecord
															If xpot = 1 Then scale2 = typedVal.Value.ToString()
															If xpot = 2 Then scale4 = CDbl(((typedVal.Value).ToString))
															If xpot = 3 Then scale3 = CDbl(((typedVal.Value).ToString))
															If xpot = 5 Then scale1 = CDbl(((typedVal.Value).ToString))
															If xpot = 6 Then scale5 = typedVal.Value.ToString()
															xpot += 1
														Next

														' An empty or "0" entry 6 falls back to 8. Any other
														' text is converted implicitly to Integer and throws
														' if it is not numeric.
														If scale5 = "" Or scale5 = "0" Then
															scale6 = 8
														Else
															scale6 = scale5
														End If

														' This is the fraction of the pipe covered up to the
														' crossing, used to interpolate linearly between oib_okna_prije1
														' and oib_okna_poslije1. Example: chainages 100 and 150 with the
														' crossing 20 from oib_okna_prije1 give 0.4, and levels 210.00
														' and 209.00 then give 209.60. Equal chainages make
														' the divisor zero, and Double division then gives
														' Infinity or NaN rather than an exception.
														Dim obrno As Double = pokareje_oib1 / (pppOK2 - pppOK1)
														' tacka1_final is the level on line1's own profile
														' at the crossing, interpolated between the Z values
														' of its two looked-up points.
														Dim tacka1_final As Double = kota_terena_okna11 + (kota_terena_okna12 - kota_terena_okna11) * obrno

														' tacka2_final is the other pipe's level at the
														' crossing. It interpolates line2's "KU" and "KN"
														' levels by how far the crossing lies along line2's
														' own chainage span.
														Dim obrno2 As Double = pokareje_oib3 / (pppOK4 - pppOK3)
														Dim tacka2_final As Double = pppoker3 + (pppoker4 - pppoker3) * obrno2

														Dim start_tacka As Point3d
														start_tacka = bbr.Position
														' Horizontal position is the anchor X plus 2 plus
														' chainage divided by scale4. For example, anchor X
														' 0, chainage 120 and scale4 2 give 62.
														Dim xtacka As Double = start_tacka.X + 2 + ((pppOK1 + pokareje_oib1)) / CDbl(scale4)
														start_tacka = bbr.Position
														' Vertical position is not scaled. A level of 209.60
														' with scale1 200 lands 9.60 above the anchor.
														Dim ytacka As Double = start_tacka.Y + ((tacka1_final) - CDbl(scale1))

														Dim tacka_podatak As Point3d
														tacka_podatak = New Point3d(xtacka, ytacka, 0)
														Dim oznaka_promjera As String = "ID"
														Dim debljina_stjenke As String = "0"
														' Only "ID" or "OD" in the other pipe's entry 30
														' brings in a wall thickness from entry 29, and any
														' other marker treats the wall as zero.
														If pjetermo_1 = "ID" Then
															oznaka_promjera = "ID"
														End If
														If pjetermo_1 = "OD" Then
															oznaka_promjera = "OD"
														End If

														If pjetermo_1 = "ID" Or pjetermo_1 = "OD" Then
															debljina_stjenke = peTyp_1
														Else
															debljina_stjenke = "0"
														End If
														' Entry 5 of the other pipe is read in millimetres,
														' so multiplying by 0.001 and then 0.5 gives a
														' radius in drawing units. For example, "300" gives
														' 0.15.
														Dim offset_y As Double = prikljucak1_1 * 0.001 * 0.5
														Dim offset_y2 As Double = prikljucak1_1 * 0.001 * 0.5 + debljina_stjenke * 0.001

														' With "ID", the first ellipse is the inner bore and
														' the second adds the wall. A thickness of 20 on a
														' 300 size gives radii 0.15 and 0.17.
														If pjetermo_1 = "ID" Then offset_y = prikljucak1_1 * 0.001 * 0.5 : offset_y2 = prikljucak1_1 * 0.001 * 0.5 + debljina_stjenke * 0.001
														' With "OD", the size is taken as the outside, so
														' the inner radius loses the wall. 300 with 20 gives
														' 0.13, and the outer stays 0.15.
														If pjetermo_1 = "OD" Then offset_y = prikljucak1_1 * 0.001 * 0.5 - debljina_stjenke * 0.001 : offset_y2 = prikljucak1_1 * 0.001 * 0.5

														Dim x_presjeka As Double
														Dim y_presjeka As Double
														start_tacka = bbr.Position
														x_presjeka = start_tacka.X + 2 + ((pppOK1 + pokareje_oib1)) / CDbl(scale4)
														start_tacka = bbr.Position
														' The section centre sits one inner radius above the
														' other pipe's interpolated level, so the ellipse's
														' lowest point rests on that level.
														y_presjeka = start_tacka.Y + ((tacka2_final) - CDbl(scale1)) + offset_y


														Dim tacka_2_podatak As New Point3d(x_presjeka, y_presjeka, 0)
														' The cross product of the UCS X and Y axes is the
														' UCS Z axis, which gives the ellipses a plane
														' parallel to the current UCS.
														Dim acVec3d As Vector3d = mdb.Ucsxdir
														Dim avec3s As Vector3d = mdb.Ucsydir
														Dim normal_vector As Vector3d
														normal_vector = acVec3d.CrossProduct(avec3s)
														Dim jedinicna_normala As Vector3d = normal_vector.GetNormal()

														' A zero radius would give a zero-length major axis,
														' so no section is drawn when the size is "0", for
														' example when XData entry 5 is missing.
														If Not offset_y = 0 Then
															' The major axis points along Y with length
															' offset_y, and the radius ratio 1/scale4 shrinks
															' the horizontal half-axis to match the horizontal
															' scale. With scale4 2 and radius 0.15, the ellipse
															' is 0.075 wide on each side.
															Dim elip1 As New Ellipse(tacka_2_podatak, jedinicna_normala, New Vector3d(0, offset_y, 0), 1 / CDbl(scale4), 0, 2 * Math.PI)
															elip1.SetDatabaseDefaults(mdb)
															elip1.Layer = line2.Layer
															btr.AppendEntity(elip1)
															tr.AddNewlyCreatedDBObject(elip1, True)

															' The second ellipse shares the same centre and
															' ratio, and its vertical half-axis is offset_y2,
															' the other wall face. Without an "ID" or "OD"
															' marker the two coincide.
															Dim elp_offset As New Ellipse(tacka_2_podatak, jedinicna_normala, New Vector3d(0, offset_y2, 0), 1 / CDbl(scale4), 0, 2 * Math.PI)
															elp_offset.SetDatabaseDefaults(mdb)
															elp_offset.Layer = line2.Layer
															btr.AppendEntity(elp_offset)
															tr.AddNewlyCreatedDBObject(elp_offset, True)


														End If


														' The guide line runs vertically from the anchor's
														' baseline Y up to this profile's own level at the
														' crossing, at the same X as the section, and is
														' drawn in colour 8.
														Dim line1Offset As New Line(New Point3d(tacka_2_podatak.X, bbr.Position.Y, 0), tacka_podatak)
														line1Offset.SetDatabaseDefaults(mdb)
														line1Offset.ColorIndex = 8
														btr.AppendEntity(line1Offset)
														tr.AddNewlyCreatedDBObject(line1Offset, True)

														' The size label is anchored by its middle-left
														' point 0.3 above the profile level at the crossing.
														Dim tekst_dimenzije As New DBText
														tekst_dimenzije.SetDatabaseDefaults(mdb)
														tekst_dimenzije.VerticalMode = TextVerticalMode.TextVerticalMid
														tekst_dimenzije.HorizontalMode = TextHorizontalMode.TextLeft
														tekst_dimenzije.AlignmentPoint = New Point3d(tacka_podatak.X, tacka_podatak.Y + 0.3, 0)

														'kut sijecenja
														tekst_dimenzije.Rotation = kut90
														tekst_dimenzije.Height = 0.2
														tekst_dimenzije.WidthFactor = 0.8
														tekst_dimenzije.TextString = "DN" & prikljucak1_1
														' Every palette row whose first column equals the
														' other pipe's layer suffix prefixes the label with
														' its second column. If several rows match, the last
														' one wins, and with none the label stays "DN" plus
														' the size.
														For i2 As Integer = 0 To mypalleteWD.ListView1.Items.Count - 1
															If pppL2 = mypalleteWD.ListView1.Items.Item(i2).SubItems.Item(0).Text Then
																tekst_dimenzije.TextString = mypalleteWD.ListView1.Items.Item(i2).SubItems.Item(1).Text & " DN" & prikljucak1_1
															End If
														Next
														tekst_dimenzije.Layer = line2.Layer
														btr.AppendEntity(tekst_dimenzije)
														tr.AddNewlyCreatedDBObject(tekst_dimenzije, True)
														' The chainage text splits the crossing chainage
														' into kilometres and a metre part padded to three
														' integer digits. For example, 1234.567 gives
														' "1+234.57" and 87.5 gives "0+087.50", with the
														' decimal separator taken from the current culture.
														Dim stacionaza_km As String = "0"
														Dim stacionaza_m As String = "0"
														' The crossing chainage is the first identifier's
														' chainage plus the plan distance from it, the same
														' value used for the X position.
														Dim stacionaza_presjeka As Double = pppOK1 + pokareje_oib1
														If CLng(Math.Truncate(stacionaza_presjeka)) \ 1000 = 0 Then
															stacionaza_km = "0"

															stacionaza_m = Math.Round(stacionaza_presjeka Mod 1000, 2)
															stacionaza_m = Format(stacionaza_presjeka Mod 1000, "000.00")
														Else
															stacionaza_km = CLng(Math.Truncate(stacionaza_presjeka)) \ 1000
															stacionaza_m = Math.Round(stacionaza_presjeka Mod 1000, 2)
															stacionaza_m = Format(stacionaza_presjeka Mod 1000, "000.00")
														End If
														Dim stacionaza_tekst As String = stacionaza_km & "+" & stacionaza_m


														' The chainage label normally stands bottom-aligned
														' 0.1 above the anchor's baseline.
														Dim text_pozicija As New DBText
														text_pozicija.SetDatabaseDefaults(mdb)
														text_pozicija.VerticalMode = TextVerticalMode.TextBottom
														text_pozicija.HorizontalMode = TextHorizontalMode.TextLeft
														text_pozicija.AlignmentPoint = New Point3d(tacka_podatak.X, bbr.Position.Y + 0.1, 0)
														' When the crossing rounds to the same tenth as
														' either end chainage, the label is anchored by its
														' top instead and moved 0.02 to the right.
														If Math.Round(pppOK1 + pokareje_oib1, 1) = Math.Round(pppOK2, 1) Or Math.Round(pppOK2 - pokareje_oib2, 1) = Math.Round(pppOK1, 1) Then
															text_pozicija.VerticalMode = TextVerticalMode.TextTop
															text_pozicija.HorizontalMode = TextHorizontalMode.TextLeft
															text_pozicija.AlignmentPoint = New Point3d(tacka_podatak.X + 0.02, bbr.Position.Y + 0.1, 0)
														End If
														text_pozicija.Rotation = kut90
														text_pozicija.Height = 0.15
														text_pozicija.WidthFactor = 0.8
														text_pozicija.TextString = stacionaza_tekst
														text_pozicija.Layer = line2.Layer
														btr.AppendEntity(text_pozicija)
														tr.AddNewlyCreatedDBObject(text_pozicija, True)

													Next
												Else
													' No profile anchor for line1 means no profile to
													' draw on. Leaving the Using block disposes the
													' uncommitted transaction.
													MsgBox("Ne mogu pronaći uzduzni profil!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
													Exit Sub
												End If
											Else
												' Both failed range tests end the command here,
												' before the second line's profile is examined.
												MsgBox("Instalacija se ne nalazi na zeljenoj stacionazi!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
												Exit Sub
											End If
										Else
											MsgBox("Instalacija se ne nalazi na zeljenoj stacionazi!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
											Exit Sub
										End If


										' The second pass mirrors the first on line2's profile and
										' draws line1 there. It runs only after the first pass has
										' already added its entities, so a failure here also
										' discards those.
										If (pppOK3 + pokareje_oib3 <= pppOK4 + 1) Then

											If (pppOK4 - pokareje_oib4 >= pppOK3 - 1) Then
												' The filter now uses line2's layer and its "_N"
												' application name, so only anchors of line2's
												' profile match.
												Dim blocid As New ObjectIdCollection
												Dim sfRes As PromptSelectionResult
												Dim filterType(2) As TypedValue
												filterType(0) = New TypedValue(CInt(DxfCode.BlockName), "ESSO_POINTER")
												filterType(1) = New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), line2.Layer & "_N")
												filterType(2) = New TypedValue(CInt(DxfCode.LayerName), line2.Layer)
												Dim sf As New SelectionFilter(filterType)
												Dim ed3 As Editor = Application.DocumentManager.MdiActiveDocument.Editor
												sfRes = ed3.SelectAll(sf)
												If sfRes.Status = PromptStatus.OK Then
													Dim sSet As SelectionSet
													sSet = sfRes.Value
													blocid = New ObjectIdCollection(sSet.GetObjectIds)
													For Each objId As ObjectId In blocid
														'prolaz kroz oznake revizionih i izljeva u red, dodavanje oznaka
														Dim objec1 As Entity = tr.GetObject(objId, OpenMode.ForRead)
														Dim acResXRecord As ResultBuffer
														Dim bbr As BlockReference = DirectCast(objec1, BlockReference)
														Dim scale1 As String = "3"
														Dim scale2 As String = "0"
														Dim scale3 As String = "0.1"
														Dim scale4 As String = "1"
														Dim scale5 As String = "0"
														Dim scale6 As Integer = 8
														Dim xpot As Integer = 0
														acResXRecord = objec1.GetXDataForApplication(line2.Layer & "_N")

														' As in the first pass, an anchor lacking its scale
														' XData ends the whole command without committing.
														If acResXRecord Is Nothing Then
															tr.Dispose()
															Exit Sub
														End If

														For Each typedVal In acResXRecord
															If xpot = 1 Then scale2 = typedVal.Value.ToString()
															If xpot = 2 Then scale4 = CDbl(((typedVal.Value).ToString))
															If xpot = 3 Then scale3 = CDbl(((typedVal.Value).ToString))
															If xpot = 5 Then scale1 = CDbl(((typedVal.Value).ToString))
															If xpot = 6 Then scale5 = typedVal.Value.ToString()
															xpot += 1
														Next

														If scale5 = "" Or scale5 = "0" Then
															scale6 = 8
														Else
															scale6 = scale5
														End If

														' Here the own-profile level interpolates line2's
														' two point Z values along line2's chainage span.
														Dim obrno As Double = pokareje_oib3 / (pppOK4 - pppOK3)
														Dim tacka1_final As Double = kota_terena_okna21 + (kota_terena_okna22 - kota_terena_okna21) * obrno

														' The drawn pipe is now line1, so its level at the
														' crossing comes from line1's "KU" and "KN" levels,
														' using the same fraction as in the first pass.
														Dim obrno2 As Double = pokareje_oib1 / (pppOK2 - pppOK1)
														Dim tacka2_final As Double = pppoker1 + (pppoker2 - pppoker1) * obrno2

														Dim start_tacka As Point3d
														start_tacka = bbr.Position
														' The X position uses line2's crossing chainage, so
														' the section lands where the crossing falls on
														' line2's profile.
														Dim xtacka As Double = start_tacka.X + 2 + ((pppOK3 + pokareje_oib3)) / CDbl(scale4)
														start_tacka = bbr.Position
														Dim ytacka As Double = start_tacka.Y + ((tacka1_final) - CDbl(scale1))

														Dim tacka_podatak As Point3d
														tacka_podatak = New Point3d(xtacka, ytacka, 0)
														Dim oznaka_promjera As String = "ID"
														Dim debljina_stjenke As String = "0"
														' The size, wall marker and thickness now come from
														' line1's fields: entries 5, 30 and 29.
														If pjetermo = "ID" Then
															oznaka_promjera = "ID"
														End If
														If pjetermo = "OD" Then
															oznaka_promjera = "OD"
														End If

														If pjetermo = "ID" Or pjetermo = "OD" Then
															debljina_stjenke = peTyp
														Else
															debljina_stjenke = "0"
														End If
														' The radius arithmetic matches the first pass. For
														' example, "200" gives 0.1, and with "OD" and a wall
														' of 10 the inner radius becomes 0.09.
														Dim offset_y As Double = prikljucak1 * 0.001 * 0.5
														Dim offset_y2 As Double = prikljucak1 * 0.001 * 0.5 + debljina_stjenke * 0.001

														If pjetermo = "ID" Then offset_y = prikljucak1 * 0.001 * 0.5 : offset_y2 = prikljucak1 * 0.001 * 0.5 + debljina_stjenke * 0.001
														If pjetermo = "OD" Then offset_y = prikljucak1 * 0.001 * 0.5 - debljina_stjenke * 0.001 : offset_y2 = prikljucak1 * 0.001 * 0.5

														Dim x_presjeka As Double
														Dim y_presjeka As Double
														start_tacka = bbr.Position
														x_presjeka = start_tacka.X + 2 + ((pppOK3 + pokareje_oib3)) / CDbl(scale4)
														start_tacka = bbr.Position
														' The centre again sits one inner radius above the
														' drawn pipe's level, here line1's interpolated
														' level.
														y_presjeka = start_tacka.Y + ((tacka2_final) - CDbl(scale1)) + offset_y


														Dim tacka_2_podatak As New Point3d(x_presjeka, y_presjeka, 0)
														Dim acVec3d As Vector3d = mdb.Ucsxdir
														Dim avec3s As Vector3d = mdb.Ucsydir
														Dim normal_vector As Vector3d
														normal_vector = acVec3d.CrossProduct(avec3s)
														Dim jedinicna_normala As Vector3d = normal_vector.GetNormal()


														' The zero-radius guard applies here as well, and
														' the ellipses go on line1's layer rather than on
														' the profile's.
														If Not offset_y = 0 Then
															Dim elip1 As New Ellipse(tacka_2_podatak, jedinicna_normala, New Vector3d(0, offset_y, 0), 1 / CDbl(scale4), 0, 2 * Math.PI)
															elip1.SetDatabaseDefaults(mdb)
															elip1.Layer = line1.Layer
															btr.AppendEntity(elip1)
															tr.AddNewlyCreatedDBObject(elip1, True)

															Dim elp_offset As New Ellipse(tacka_2_podatak, jedinicna_normala, New Vector3d(0, offset_y2, 0), 1 / CDbl(scale4), 0, 2 * Math.PI)
															elp_offset.SetDatabaseDefaults(mdb)
															elp_offset.Layer = line1.Layer
															btr.AppendEntity(elp_offset)
															tr.AddNewlyCreatedDBObject(elp_offset, True)



														End If


														' The guide line on line2's profile rises from the
														' anchor baseline to line2's own level at the
														' crossing.
														Dim line1Offset As New Line(New Point3d(tacka_2_podatak.X, bbr.Position.Y, 0), tacka_podatak)
														line1Offset.SetDatabaseDefaults(mdb)
														line1Offset.ColorIndex = 8
														btr.AppendEntity(line1Offset)
														tr.AddNewlyCreatedDBObject(line1Offset, True)

														Dim tekst_dimenzije As New DBText
														tekst_dimenzije.SetDatabaseDefaults(mdb)
														tekst_dimenzije.VerticalMode = TextVerticalMode.TextVerticalMid
														tekst_dimenzije.HorizontalMode = TextHorizontalMode.TextLeft
														tekst_dimenzije.AlignmentPoint = New Point3d(tacka_podatak.X, tacka_podatak.Y + 0.3, 0)

														'kut sijecenja
														tekst_dimenzije.Rotation = kut90
														tekst_dimenzije.Height = 0.2
														tekst_dimenzije.WidthFactor = 0.8
														' This label names line1, the pipe being drawn,
														' using its entry 5 size.
														tekst_dimenzije.TextString = "DN" & prikljucak1
														' The palette is matched on line1's layer suffix,
														' the last matching row again winning.
														For i2 As Integer = 0 To mypalleteWD.ListView1.Items.Count - 1
															If pppL1 = mypalleteWD.ListView1.Items.Item(i2).SubItems.Item(0).Text Then
																tekst_dimenzije.TextString = mypalleteWD.ListView1.Items.Item(i2).SubItems.Item(1).Text & " DN" & prikljucak1
															End If
														Next
														tekst_dimenzije.Layer = line1.Layer
														btr.AppendEntity(tekst_dimenzije)
														tr.AddNewlyCreatedDBObject(tekst_dimenzije, True)
														' Same chainage format as the first pass. For
														' example, 2005.1 gives "2+005.10".
														Dim stacionaza_km As String = "0"
														Dim stacionaza_m As String = "0"
														Dim stacionaza_presjeka As Double = pppOK3 + pokareje_oib3
														If CLng(Math.Truncate(stacionaza_presjeka)) \ 1000 = 0 Then
															stacionaza_km = "0"

															stacionaza_m = Math.Round(stacionaza_presjeka Mod 1000, 2)
															stacionaza_m = Format(stacionaza_presjeka Mod 1000, "000.00")
														Else
															stacionaza_km = CLng(Math.Truncate(stacionaza_presjeka)) \ 1000
															stacionaza_m = Math.Round(stacionaza_presjeka Mod 1000, 2)
															stacionaza_m = Format(stacionaza_presjeka Mod 1000, "000.00")
														End If
														Dim stacionaza_tekst As String = stacionaza_km & "+" & stacionaza_m

														Dim text_pozicija As New DBText
														text_pozicija.SetDatabaseDefaults(mdb)
														text_pozicija.VerticalMode = TextVerticalMode.TextBottom
														text_pozicija.HorizontalMode = TextHorizontalMode.TextLeft
														' The chainage label sits 0.1 above line2's anchor
														' baseline.
														text_pozicija.AlignmentPoint = New Point3d(tacka_podatak.X, bbr.Position.Y + 0.1, 0)
														' The same end-chainage test as the first pass,
														' applied to line2's chainages and distances.
														If Math.Round(pppOK3 + pokareje_oib3, 1) = Math.Round(pppOK4, 1) Or Math.Round(pppOK4 - pokareje_oib4, 1) = Math.Round(pppOK3, 1) Then
															text_pozicija.VerticalMode = TextVerticalMode.TextTop
															text_pozicija.HorizontalMode = TextHorizontalMode.TextLeft
															text_pozicija.AlignmentPoint = New Point3d(tacka_podatak.X + 0.02, bbr.Position.Y + 0.1, 0)
														End If
														text_pozicija.Rotation = kut90
														text_pozicija.Height = 0.15
														text_pozicija.WidthFactor = 0.8
														text_pozicija.TextString = stacionaza_tekst
														text_pozicija.Layer = line1.Layer
														btr.AppendEntity(text_pozicija)
														tr.AddNewlyCreatedDBObject(text_pozicija, True)

													Next
												Else
													' This and the two warnings below end the command
													' without committing, so the first pass's entities
													' are dropped too.
													MsgBox("Ne mogu pronaći uzduzni profil!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
													Exit Sub
												End If
											Else
												MsgBox("Instalacija se ne nalazi na zeljenoj stacionazi!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
												Exit Sub
											End If
										Else
											MsgBox("Instalacija se ne nalazi na zeljenoj stacionazi!", MsgBoxStyle.OkOnly, "ElneVo - Upozorenje")
											Exit Sub
										End If
									End If
									' Commit is reached only after both passes have drawn on every
									' anchor found, and only then do the new entities stay in the
									' drawing.
									tr.Commit()
									tr.Dispose()
								End If
							End If
						End Using
					' A cancelled or failed second pick ends the command quietly with no message.
					Case PromptStatus.Cancel
					Case PromptStatus.Error
				End Select
			' Likewise, cancelling the first pick ends the command without prompting for the
			' second line.
			Case PromptStatus.Cancel
			Case PromptStatus.Error
		End Select
	End Sub
End Module
