' Maintains channel marker circles in the active drawing, which are identified by their extended
' data. Deleting a channel first erases circles registered under the application name ESScad_KANAL
' followed by the channel number. It then strips that number from the semicolon-separated list on
' circles registered under plain ESScad_KANAL, erasing any circle whose list held only that
' number. Changing a channel's data overwrites the single string stored under the numbered
' application name. Each routine works inside one transaction on the active document and commits
' only if every selected circle yields its extended data.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports ESS
Imports Bricscad.EditorInput
Partial Module Module1



	''' <summary>
	''' Both passes share one transaction, so the erasures and rewritten lists are committed
	''' together; the result is False on every path.
	''' </summary>
	Public Function brisanje_kruga_kanala_rekonekt(ByVal broj_s)
		Dim db As Database
		Dim doc As Bricscad.ApplicationServices.Document = Application.DocumentManager.MdiActiveDocument
		db = doc.Database

		Dim acTrans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction

		Using acTrans

			Dim typedValueList As TypedValue()
			Dim sfilter As Bricscad.EditorInput.SelectionFilter
			Dim ename As ObjectId

			Dim selection As PromptSelectionResult

			Dim edname As ObjectIdCollection = New ObjectIdCollection
			typedValueList = New TypedValue(1) {}
			typedValueList.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
			' Group code 1001 filters on the application name, so only circles carrying extended
			' data for that exact numbered name are selected, for example ESScad_KANAL7 when
			' broj_s is 7.
			typedValueList.SetValue(New TypedValue(1001, "ESScad_KANAL" & broj_s), 1)
			sfilter = New Bricscad.EditorInput.SelectionFilter(typedValueList)
			Dim edd As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
			selection = edd.SelectAll(sfilter)
			If selection.Status = Bricscad.EditorInput.PromptStatus.OK Then
				Dim sSet As Bricscad.EditorInput.SelectionSet = selection.Value
				edname = New Teigha.DatabaseServices.ObjectIdCollection(sSet.GetObjectIds())
				For Each Obj As Object In edname
					Dim CircleEntityDB As Entity = acTrans.GetObject(Obj, OpenMode.ForWrite)


					Dim brojac As Integer = 0
					Dim rb As ResultBuffer = CircleEntityDB.GetXDataForApplication("ESScad_KANAL" & broj_s)
					' Disposing the uncommitted transaction before returning also discards every
					' erase already made earlier in this loop.
					If rb Is Nothing Then
						acTrans.Dispose()
						Return False
					Else
						CircleEntityDB.Erase()
					End If

				Next
			End If


			Dim edname2 As ObjectIdCollection = New ObjectIdCollection

			Dim typedValueList2(1) As TypedValue
			typedValueList2.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
			' In the second pass, circles under the unnumbered name hold one list of channel
			' numbers that several channels can share.
			typedValueList2.SetValue(New TypedValue(1001, "ESScad_KANAL"), 1)
			Dim sfilter2 As Bricscad.EditorInput.SelectionFilter = New Bricscad.EditorInput.SelectionFilter(typedValueList2)
			Dim selection2 As PromptSelectionResult
			Dim edd2 As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
			selection2 = edd2.SelectAll(sfilter2)
			If selection2.Status = Bricscad.EditorInput.PromptStatus.OK Then
				Dim sSet2 As Bricscad.EditorInput.SelectionSet = selection2.Value
				edname2 = New Teigha.DatabaseServices.ObjectIdCollection(sSet2.GetObjectIds())
				For Each Obj As Object In edname2
					Dim CircleEntityDB As Entity = acTrans.GetObject(Obj, OpenMode.ForWrite)

					Dim rb As ResultBuffer = CircleEntityDB.GetXDataForApplication("ESScad_KANAL")
					Dim s_broj As String = ""

					Dim brojac As Integer = 0
					If rb Is Nothing Then
						acTrans.Dispose()
						Return False
					Else
						' Index 0 of the buffer is the 1001 application name, so brojac = 1 picks
						' the first data value, which is the stored number list.
						For Each dataa As TypedValue In rb
							If brojac = 1 Then
								s_broj = dataa.Value.ToString
							End If
							brojac = brojac + 1
						Next

						Dim s_broj_2 As String = ""
						Dim br As Integer = 0
						' A marker with no stored numbers, or only another channel's, is left unchanged.
						If s_broj <> "" Then
							If InStr(1, s_broj, ";") = 0 Then
								If s_broj = broj_s Then CircleEntityDB.Erase()
							Else
								' The list is rebuilt without broj_s, keeping the original order
								' and joining with semicolons; 3;5;7 with broj_s 5 gives 3;7,
								' while 5;5 gives an empty string and the circle is kept.
								Dim popis_brojeva = s_broj.Split(";")
								For i_broja = 0 To UBound(popis_brojeva)
									If popis_brojeva(i_broja) <> broj_s Then
										If br = 0 Then
											s_broj_2 = s_broj_2 & popis_brojeva(i_broja)
										Else
											s_broj_2 = s_broj_2 & ";" & popis_brojeva(i_broja)
										End If
										br = br + 1
									End If
								Next

								' The new buffer replaces the ESScad_KANAL extended data with just
								' the application name and the rebuilt list.
								Dim acResBuf2 As ResultBuffer
								Dim typedValue2(1) As TypedValue

								typedValue2.SetValue(New TypedValue(1001, "ESScad_KANAL"), 0)
								typedValue2.SetValue(New TypedValue(1000, s_broj_2), 1)
								acResBuf2 = New ResultBuffer(typedValue2)

								CircleEntityDB.XData = acResBuf2
							End If
						End If
					End If
				Next
			End If

			' This is reached only when no selected circle lacked its extended data, so all
			' erasures and rewrites from both passes become permanent at once.
			acTrans.Commit()
			acTrans.Dispose()
		End Using


		Return False
	End Function

	''' <summary>
	''' Overwrites the data string of every circle registered under ESScad_KANAL followed by broj_s
	''' with s_broj_kanala, all in one transaction; the result is False in every case.
	''' </summary>
	Public Function promjeni_podatke_u_krugu_rekonekt(ByVal broj_s As String, ByVal s_broj_kanala As String)
		Dim db As Database
		Dim doc As Bricscad.ApplicationServices.Document = Application.DocumentManager.MdiActiveDocument
		db = doc.Database

		Dim acTrans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction

		Using acTrans

			Dim typedValueList As TypedValue()
			Dim sfilter As Bricscad.EditorInput.SelectionFilter
			Dim ename As ObjectId

			Dim selection As PromptSelectionResult

			Dim edname As ObjectIdCollection = New ObjectIdCollection
			typedValueList = New TypedValue(1) {}
			typedValueList.SetValue(New TypedValue(DxfCode.Start, "Circle,"), 0)
			typedValueList.SetValue(New TypedValue(1001, "ESScad_KANAL" & broj_s), 1)
			sfilter = New Bricscad.EditorInput.SelectionFilter(typedValueList)
			Dim edd As Bricscad.EditorInput.Editor = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
			selection = edd.SelectAll(sfilter)
			If selection.Status = Bricscad.EditorInput.PromptStatus.OK Then
				Dim sSet As Bricscad.EditorInput.SelectionSet = selection.Value
				edname = New Teigha.DatabaseServices.ObjectIdCollection(sSet.GetObjectIds())
				For Each Obj As Object In edname
					Dim CircleEntityDB As Entity = acTrans.GetObject(Obj, OpenMode.ForWrite)


					Dim brojac As Integer = 0
					Dim rb As ResultBuffer = CircleEntityDB.GetXDataForApplication("ESScad_KANAL" & broj_s)
					' A selected circle without this extended data aborts the run and discards
					' rewrites already made to earlier circles.
					If rb Is Nothing Then
						acTrans.Dispose()
						Return False
					Else
						Dim acResBuf2 As ResultBuffer
						Dim typedValue2(1) As TypedValue

						' The buffer keeps the same numbered application name and holds one
						' string, so any further values previously stored under that name are
						' dropped.
						typedValue2.SetValue(New TypedValue(1001, "ESScad_KANAL" & broj_s), 0)
						typedValue2.SetValue(New TypedValue(1000, s_broj_kanala), 1)
						acResBuf2 = New ResultBuffer(typedValue2)

						CircleEntityDB.XData = acResBuf2
					End If

				Next
			End If
			acTrans.Commit()
			acTrans.Dispose()
		End Using


		Return False
	End Function

End Module
