' Draws one symbol into the active drawing. The first time a given block name is used, it builds a
' block definition from an arc and four lines. Each call then lets the user drag a reference to
' that block into place. Both branches of the name check follow the same insertion path: after
' ed.Drag, the shared identifikator decides whether the reference is kept. A kept reference gets
' XData under VcadShema, is flattened to Z = 0, is put on layer IME_LEJERA and is appended to
' model space before the transaction commits.
Imports System
Imports System.ComponentModel
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.Geometry
Imports System.Windows.Forms

Partial Module FM_Module1


	Public Sub ALK2()

		Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
		Dim db As Database = doc.Database

		' Every point and the reference start from the origin, so the block's base point is
		' (0,0,0) and the drag supplies the real location.
		Dim insertionPoint As New Point3d(0, 0, 0)
		Dim Ins As Point3d

		Using tr As Transaction = db.TransactionManager.StartTransaction()

			' These distances come in pairs: u1 + u2 = 0.3559 + 0.2441 = 0.6 = u6, and u8 − u11 =
			' 0.65 − 0.35 = 0.3 = u9 − u10 = 0.7066 − 0.4066.
			Const u1 = (0.3559)
			Const u2 = (0.2441)
			Const u3 = (0.4)
			Const u4 = (0.1)
			Const u5 = (0.15)
			Const u6 = (0.6)
			Const u7 = (0.24)
			Const u8 = (0.65)
			Const u9 = (0.7066)
			Const u10 = (0.4066)
			Const u11 = (0.35)

			Dim btx As BlockTable = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)

			' The name depends on NAREDBA and IME_LEJERA, so each combination's definition is
			' built once and later calls reuse it through the Else branch.
			If btx.Has("Vcad" & NAREDBA & IME_LEJERA) = False Then

				' The definition is created in the same transaction as the insertion. If Commit is
				' never reached, disposing the transaction aborts it and discards the new
				' definition too.
				btx.UpgradeOpen()
				Dim btr As New BlockTableRecord()
				btr.Name = "Vcad" & NAREDBA & IME_LEJERA
				btr.Explodable = False
				btx.Add(btr)
				tr.AddNewlyCreatedDBObject(btr, True)

				Dim T1 As Point3d = PolarPoint(insertionPoint, KUT180, u1)


				' The radius 0.15 equals u5. The arc gets only database defaults, while each line
				' below is also assigned layer IME_LEJERA.
				Dim c As New Arc(T1, 0.15, KUT270, KUT90)
				c.SetDatabaseDefaults(db)
				btr.AppendEntity(c)
				tr.AddNewlyCreatedDBObject(c, True)

				Dim T2 As Point3d = PolarPoint(insertionPoint, KUT180, u2)
				Dim T3 As Point3d = PolarPoint(T2, KUT270, u4)

				Dim T6 As Point3d = PolarPoint(T2, KUT90, u4)

				Dim T8 As Point3d = PolarPoint(T2, KUT270, u5)

				Dim T11 As Point3d = PolarPoint(T2, KUT90, u5)

				Dim T14 As Point3d = PolarPoint(insertionPoint, KUT0, u1)
				Dim T15 As Point3d = PolarPoint(T3, KUT0, u6)

				Dim T17 As Point3d = PolarPoint(T14, KUT270, u7)
				Dim T18 As Point3d = PolarPoint(T6, KUT0, u3)

				Dim T20 As Point3d = PolarPoint(T14, KUT90, u7)
				Dim T21 As Point3d = PolarPoint(T8, KUT0, u8)

				Dim T23 As Point3d = PolarPoint(T11, KUT0, u11)

				Dim Line1 As New Line(T21, T23)
				Line1.SetDatabaseDefaults(db)
				Line1.Layer = IME_LEJERA
				btr.AppendEntity(Line1)
				tr.AddNewlyCreatedDBObject(Line1, True)

				Dim T23a As Point3d = PolarPoint(T8, KUT0, u9)
				Dim T23b As Point3d = PolarPoint(T11, KUT0, u10)

				Line1 = New Line(T23a, T23b)
				Line1.SetDatabaseDefaults(db)
				Line1.Layer = IME_LEJERA
				btr.AppendEntity(Line1)
				tr.AddNewlyCreatedDBObject(Line1, True)

				' The lines from T3 and T6 run for different lengths, u6 = 0.6 and u3 = 0.4.
				Line1 = New Line(T3, T15)
				Line1.SetDatabaseDefaults(db)
				Line1.Layer = IME_LEJERA
				btr.AppendEntity(Line1)
				tr.AddNewlyCreatedDBObject(Line1, True)

				Line1 = New Line(T6, T18)
				Line1.SetDatabaseDefaults(db)
				Line1.Layer = IME_LEJERA
				btr.AppendEntity(Line1)
				tr.AddNewlyCreatedDBObject(Line1, True)

				Dim objId As ObjectId = btx(btr.Name)

				' The reference is not yet in any database. It joins model space only when
				' identifikator is 1 after the drag, and is otherwise disposed.
				Dim br As New BlockReference(insertionPoint, objId)
				' identifikator is shared state, reset here so that a value left from an earlier
				' call cannot count as acceptance when it is read after ed.Drag.
				identifikator = 0
				' Rotation is set before the drag so the preview already shows the final angle.
				br.Rotation = ROTACIJA_OBJEKTA

				Dim jig As New Class_jig(br)
				Dim ed As Editor = doc.Editor
				ed.Drag(jig)

				If identifikator = 1 Then

					Dim rat As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)

					' XData can only name a registered application, so VcadShema is added to the
					' RegAppTable if it is missing.
					If rat.Has("VcadShema") = False Then
						rat.UpgradeOpen()
						Dim ratr As New RegAppTableRecord()
						ratr.Name = "VcadShema"
						rat.Add(ratr)
						tr.AddNewlyCreatedDBObject(ratr, True)
					End If

					' The array holds eleven entries, indices 0 to 10: the app name, then
					' IME_OBJEKTA, PROFIL_OBJEKTA and RADNI_TLAK, then seven "0" strings.
					Dim acTypValAr(10) As TypedValue
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
					Dim rb As New ResultBuffer(acTypValAr)
					br.XData = rb

					' Any Z produced by the drag is dropped, so the reference sits at Z = 0.
					br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
					' SetDatabaseDefaults runs before the Layer assignment, so the default layer
					' it sets is replaced by IME_LEJERA.
					br.SetDatabaseDefaults(db)
					br.Layer = IME_LEJERA

					Dim cs As BlockTableRecord = DirectCast(tr.GetObject(btx(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
					cs.Origin = insertionPoint
					cs.AppendEntity(br)
					tr.AddNewlyCreatedDBObject(br, True)
					tr.Commit()
					rat.Dispose()
					tr.Dispose()

				Else
					' The reference never entered the database, so it is disposed here and the
					' transaction ends without Commit.
					br.Dispose()

				End If

			Else

				Dim naziv As String
				Dim objId As ObjectId

				naziv = "Vcad" & NAREDBA & IME_LEJERA
				' This is the branch where Has returned True, so the indexer finds the entry.
				objId = btx(naziv)

				Dim br As New BlockReference(insertionPoint, objId)
				identifikator = 0
				br.Rotation = ROTACIJA_OBJEKTA


				Dim jig As New Class_jig(br)
				Dim ed As Editor = doc.Editor
				ed.Drag(jig)

				If identifikator = 1 Then

					Dim rat As RegAppTable = DirectCast(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)


					If rat.Has("VcadShema") = False Then
						rat.UpgradeOpen()
						Dim ratr As New RegAppTableRecord()
						ratr.Name = "VcadShema"
						rat.Add(ratr)
						tr.AddNewlyCreatedDBObject(ratr, True)
					End If

					Dim acTypValAr(10) As TypedValue
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VcadShema"), 0)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, IME_OBJEKTA), 1)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, PROFIL_OBJEKTA), 2)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, RADNI_TLAK), 3)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 4)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 5)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 6)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 7)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 8)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 9)
					acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataAsciiString, "0"), 10)
					Dim rb As New ResultBuffer(acTypValAr)
					br.XData = rb

					br.Position = New Point3d(br.Position.X, br.Position.Y, 0)
					br.SetDatabaseDefaults(db)
					br.Layer = IME_LEJERA

					Dim cs As BlockTableRecord = DirectCast(tr.GetObject(btx(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
					' Apart from leaving model space Origin unset, these steps match the first
					' branch.
					cs.AppendEntity(br)
					tr.AddNewlyCreatedDBObject(br, True)
					tr.Commit()
					rat.Dispose()
					tr.Dispose()

				Else
					br.Dispose()

				End If

			End If
		End Using

	End Sub	

End Module
