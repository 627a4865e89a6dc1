' Reads a terrain height for the plan point tocka1 into NumericUpDown3, and switches which input
' controls are usable for each kind of object. The pick button hides the form and has the user
' choose three different elevation marks in the active drawing. These are either block references,
' whose insertion Z is the height, or text entities, whose text is read as the height. It fits a
' plane through the three marks and writes that plane's height at tocka1, rounded to two decimals.
' When ESS_3D_TEREN is nonzero the height comes from Class_tri instead, with no picking. The
' radio-button handlers enable, disable, check and relabel controls for each option.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports Teigha.Geometry
Imports Teigha.DatabaseServices

Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Hides the form so the user can pick in the drawing. Each return path that completes without
    ''' an exception calls Me.Show again, including cancels, rejected geometry and success.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        Dim doc As Document
        'BUTTON:pikup
        Me.Hide()
        ' A zero ESS_3D_TEREN selects manual picking of three marks. Any other value takes the
        ' height from Class_tri.visina_uredenog_terena_3d(tocka1), passed through CStr and then
        ' CDec, with no rounding to two places.
        If ESS_3D_TEREN = 0 Then

            ' The origin values are placeholders. T1, T2 and T3 are always overwritten by picks
            ' before the plane math runs, because every path that leaves a pick loop without a
            ' valid pick exits the method.
            Dim T1 As Point3d = New Point3d(0, 0, 0)
            Dim T2 As Point3d = New Point3d(0, 0, 0)

            Dim T3 As Point3d = New Point3d(0, 0, 0)
            Dim T3_prim As Point3d = New Point3d(0, 0, 0)

            ' Get the current database
            doc = Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database
            acCurDb = doc.Database

            Dim pPtRes As PromptEntityResult

            Dim pPtOpts As PromptEntityOptions
            Dim acDocEd = doc.Editor
            pPtOpts = New PromptEntityOptions("" & vbLf & "Oznacite visinsku kotu (blok ili tekst):")

            pPtOpts.SetRejectMessage(
            "Niste oznacili dobar objekat:" & vbCrLf)
            pPtOpts.AddAllowedClass(GetType(BlockReference), True)
            pPtOpts.AddAllowedClass(GetType(DBText), True)
            ' The kind of the first pick decides the branch. After a block reference, the second
            ' and third picks accept only blocks. After a text, they accept only texts, so all
            ' three marks are of one kind.
            pPtRes = acDocEd.GetEntity(pPtOpts)
            Select Case pPtRes.status
                Case PromptStatus.OK

                    ' Entities are only opened ForRead, so nothing in the drawing changes and
                    ' Commit merely ends the transaction. The Finally block releases it on every
                    ' way out, including the early Exit Sub paths and exceptions.
                    Dim TR As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Try

                        Dim acEnt As Entity = TR.GetObject(pPtRes.objectid, OpenMode.ForRead)

                        If TypeOf (acEnt) Is BlockReference Then

                            'prva visinska kota
                            Dim acBlkRef As BlockReference = CType(acEnt, BlockReference)
                            ' For block marks the insertion point's own Z is taken as the height,
                            ' so the block must be inserted at its elevation.
                            T1 = acBlkRef.Position

                            Dim acBlkRef2 As BlockReference = Nothing
                            ' Repeats until a block other than the first is picked. A cancelled,
                            ' failed or other non-OK prompt disposes the transaction, shows the
                            ' form and leaves NumericUpDown3 unchanged.
                            Do
                                'druga visinska kota
                                Dim pPtRes2 As PromptEntityResult
                                Dim pPtOpts2 As PromptEntityOptions
                                pPtOpts2 = New PromptEntityOptions("" & vbLf & "Oznacite drugu visinsku kotu (blok):")
                                pPtOpts2.SetRejectMessage(
                            "Niste oznacili dobar objekat:" & vbCrLf)
                                pPtOpts2.AddAllowedClass(GetType(BlockReference), True)
                                pPtRes2 = acDocEd.GetEntity(pPtOpts2)
                                Select Case pPtRes2.status
                                    Case PromptStatus.OK
                                        Dim acEnt2 As Entity = TR.GetObject(pPtRes2.objectid, OpenMode.ForRead)
                                        If TypeOf (acEnt2) Is BlockReference Then
                                            acBlkRef2 = CType(acEnt2, BlockReference)
                                            T2 = acBlkRef2.Position
                                            ' Marks are compared by Handle. The same block picked
                                            ' twice would give two equal points and no plane, so
                                            ' the user is warned and asked again.
                                            If acBlkRef.Handle = acBlkRef2.Handle Then
                                                MsgBox("Označili ste dvije iste točke, označite različite točke!!!", 0, "ESScad - Upozorenje")

                                            Else
                                                Exit Do

                                            End If
                                        End If

                                    Case PromptStatus.Cancel
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                    Case PromptStatus.Error
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                    Case Else
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                End Select

                            Loop

                            'treca visinska kota
                            Do
                                Dim pPtRes3 As PromptEntityResult
                                Dim pPtOpts3 As PromptEntityOptions
                                pPtOpts3 = New PromptEntityOptions("" & vbLf & "Oznacite trecu visinsku kotu (blok):")
                                pPtOpts3.SetRejectMessage(
                            "Niste oznacili dobar objekat:" & vbCrLf)
                                pPtOpts3.AddAllowedClass(GetType(BlockReference), True)
                                pPtRes3 = acDocEd.GetEntity(pPtOpts3)
                                Select Case pPtRes3.status
                                    Case PromptStatus.OK

                                        Dim acEnt3 As Entity = TR.GetObject(pPtRes3.objectid, OpenMode.ForRead)
                                        If TypeOf (acEnt3) Is BlockReference Then
                                            Dim acBlkRef3 As BlockReference = CType(acEnt3, BlockReference)
                                            T3 = acBlkRef3.Position
                                            ' The third mark must differ from both earlier marks.
                                            ' Otherwise the warning is shown and the prompt
                                            ' repeats.
                                            If acBlkRef2.Handle = acBlkRef3.Handle Then
                                                MsgBox("Označili ste dvije iste točke, označite različite točke!!!", 0, "ESScad - Upozorenje")

                                            ElseIf acBlkRef3.Handle = acBlkRef.Handle Then
                                                MsgBox("Označili ste dvije iste točke, označite različite točke!!!", 0, "ESScad - Upozorenje")

                                            Else
                                                Exit Do

                                            End If
                                        End If

                                    Case PromptStatus.Cancel
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                    Case PromptStatus.Error
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                    Case Else
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                End Select

                            Loop
                            'projekcija kote 3 na liniju ravnog terena(ravna linija koja prolazi kroz kote koje su prethodno definirane, tj oznacene)
                            Dim A12, B12, C12, A13, B13, C13, A32, B32, C32, A22_prim, B22_prim, C22_prim, A23_prim, B23_prim, C23_prim As Double
                            A12 = 0
                            B12 = 0
                            C12 = 0
                            A13 = 0
                            A22_prim = 0
                            ' With u = T2 - T1 and v = T3 - T1, A23_prim becomes the X component
                            ' u.Y*v.Z - u.Z*v.Y of the plane normal u × v.
                            A12 = T2.Y - T1.Y
                            B12 = T3.Z - T1.Z
                            C12 = T2.Z - T1.Z
                            C13 = T3.Y - T1.Y

                            A23_prim = A12 * B12 - C12 * C13
                            'formula jednadžbe ravnine

                            A13 = T2.X - T1.X
                            ' A13 and C13 are reused with new meanings, so the order of these
                            ' assignments matters. Here A22_prim becomes the Y component u.Z*v.X -
                            ' u.X*v.Z of the normal.
                            A32 = T3.Z - T1.Z
                            C32 = T2.Z - T1.Z
                            C13 = T3.X - T1.X

                            A22_prim = -1 * (A13 * A32) + C32 * C13


                            B22_prim = 0
                            C22_prim = 0
                            A32 = 0
                            B32 = 0
                            C32 = 0
                            B13 = 0
                            B23_prim = 0
                            ' B23_prim becomes the Z component u.X*v.Y - u.Y*v.X of the normal.
                            ' That is twice the signed plan area of the triangle formed by the
                            ' marks.
                            A13 = T2.X - T1.X
                            B32 = T3.Y - T1.Y
                            C13 = T2.Y - T1.Y
                            B13 = T3.X - T1.X
                            B23_prim = A13 * B32 - C13 * B13

                            ' The Z part of the normal is zero when the three marks lie on one
                            ' line in plan view. Then no plane gives a single height and nothing
                            ' is written to NumericUpDown3.
                            If B23_prim = 0 Then
                                Me.Show()
                                Exit Sub
                            End If
                            Dim D_prim As Double
                            D_prim = 0
                            ' Solves nx*(x-T1.X) + ny*(y-T1.Y) + nz*(z-T1.Z) = 0 for z at tocka1's
                            ' X and Y. Example: T1=(0,0,10), T2=(10,0,12), T3=(0,10,11) give
                            ' normal (-20,-10,100). At tocka1=(5,5), D_prim = 150 and Z = 150/100
                            ' + 10 = 11.5.
                            D_prim = 0 - (A23_prim * (tocka1.X - T1.X) + A22_prim * (tocka1.Y - T1.Y))


                            ' Only tocka1's X and Y are used. The resulting Z is rounded to two
                            ' decimals as a Decimal. A value outside NumericUpDown3's Minimum and
                            ' Maximum makes the WinForms control throw.
                            T3_prim = New Point3d(tocka1.X, tocka1.Y, D_prim / B23_prim + T1.Z)


                            'dodijeliti z poziciju u numeric up down!!!!
                            NumericUpDown3.Value = Math.Round(CDec(T3_prim.Z), 2)
                            ''sada je to uredeni teren ako to hocemo za ro pikup onda treba od toga odbiti vrijednost iz numeric up down broja 5


                        ElseIf TypeOf (acEnt) Is DBText Then
                            'prva visinska kota
                            Dim acTextRef As DBText = CType(acEnt, DBText)
                            ' For text marks the text position gives only X and Y. The Z is
                            ' replaced by the number read from the text itself.
                            T1 = acTextRef.Position
                            ' Formatting 0.6 with the current culture yields "0,6" or "0.6", so
                            ' the second character is the culture's decimal separator. The text is
                            ' rewritten to use that separator. For example, "105.40" becomes
                            ' "105,40" under a comma culture before it goes to
                            ' poravnaj_slovo_u_broj.
                            Dim d12 As Double = 0.6
                            Dim TekstTemp1 As String = "0"
                            If Mid(d12.ToString, 2, 1) = "," Then
                                TekstTemp1 = acTextRef.TextString.Replace(".", ",")
                            End If
                            If Mid(d12.ToString, 2, 1) = "." Then
                                TekstTemp1 = acTextRef.TextString.Replace(",", ".")
                            End If
                            Dim d22 As Double = poravnaj_slovo_u_broj(TekstTemp1)
                            T1 = New Point3d(T1.X, T1.Y, d22)
                            ' Same retry loop as the block branch, but for texts. A different text
                            ' must be picked, and a non-OK prompt abandons the whole pick.
                            Dim acBlkRef2 As DBText = Nothing
                            Do
                                'druga visinska kota
                                Dim pPtRes2 As PromptEntityResult
                                Dim pPtOpts2 As PromptEntityOptions
                                pPtOpts2 = New PromptEntityOptions("" & vbLf & "Oznacite drugu visinsku kotu (tekst):")
                                pPtOpts2.SetRejectMessage(
                            "Niste oznacili dobar objekat:" & vbCrLf)
                                pPtOpts2.AddAllowedClass(GetType(DBText), True)
                                pPtRes2 = acDocEd.GetEntity(pPtOpts2)
                                Select Case pPtRes2.status
                                    Case PromptStatus.OK

                                        Dim acEnt2 As Entity = TR.GetObject(pPtRes2.objectid, OpenMode.ForRead)
                                        If TypeOf (acEnt2) Is DBText Then
                                            acBlkRef2 = CType(acEnt2, DBText)

                                            T2 = acBlkRef2.Position
                                            If acTextRef.Handle = acBlkRef2.Handle Then
                                                MsgBox("Označili ste dvije iste točke, označite različite točke!!!", 0, "ESScad - Upozorenje")

                                            Else
                                                Exit Do

                                            End If
                                        End If

                                    Case PromptStatus.Cancel
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                    Case PromptStatus.Error
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                    Case Else
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                End Select

                            Loop

                            ' Starts from the first mark's normalized string. If the culture
                            ' separator is neither a comma nor a dot, neither replacement runs and
                            ' the second height is read from that same string.
                            Dim TekstTemp2 As String = TekstTemp1
                            If Mid(d12.ToString, 2, 1) = "," Then
                                TekstTemp2 = acBlkRef2.TextString.Replace(".", ",")
                            End If
                            If Mid(d12.ToString, 2, 1) = "." Then
                                TekstTemp2 = acBlkRef2.TextString.Replace(",", ".")
                            End If
                            Dim d23 As Double = poravnaj_slovo_u_broj(TekstTemp2)
                            T2 = New Point3d(T2.X, T2.Y, d23)
                            'treca visinska kota
                            Dim acBlkRef3 As DBText = Nothing
                            Do
                                Dim pPtRes3 As PromptEntityResult
                                Dim pPtOpts3 As PromptEntityOptions
                                pPtOpts3 = New PromptEntityOptions("" & vbLf & "Oznacite trecu visinsku kotu (tekst):")
                                pPtOpts3.SetRejectMessage(
                            "Niste oznacili dobar objekat:" & vbCrLf)
                                pPtOpts3.AddAllowedClass(GetType(DBText), True)
                                pPtRes3 = acDocEd.GetEntity(pPtOpts3)
                                Select Case pPtRes3.status
                                    Case PromptStatus.OK

                                        Dim acEnt3 As Entity = TR.GetObject(pPtRes3.objectid, OpenMode.ForRead)
                                        If TypeOf (acEnt3) Is DBText Then
                                            acBlkRef3 = CType(acEnt3, DBText)

                                            T3 = acBlkRef3.Position
                                            If acBlkRef2.Handle = acBlkRef3.Handle Then
                                                MsgBox("Označili ste dvije iste točke, označite različite točke!!!", 0, "ESScad - Upozorenje")

                                            ElseIf acBlkRef3.Handle = acTextRef.Handle Then
                                                MsgBox("Označili ste dvije iste točke, označite različite točke!!!", 0, "ESScad - Upozorenje")

                                            Else
                                                Exit Do

                                            End If
                                        End If

                                    Case PromptStatus.Cancel
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                    Case PromptStatus.Error
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                    Case Else
                                        TR.Dispose()
                                        Me.Show()
                                        Exit Sub
                                End Select

                            Loop
                            'projekcija kote 3 na liniju ravnog terena(ravna linija koja prolazi kroz kote koje su prethodno definirane, tj oznacene)
                            Dim TekstTemp3 As String = TekstTemp2
                            If Mid(d12.ToString, 2, 1) = "," Then
                                TekstTemp3 = acBlkRef3.TextString.Replace(".", ",")
                            End If
                            If Mid(d12.ToString, 2, 1) = "." Then
                                TekstTemp3 = acBlkRef3.TextString.Replace(",", ".")
                            End If
                            Dim d24 As Double = poravnaj_slovo_u_broj(TekstTemp3)
                            T3 = New Point3d(T3.X, T3.Y, d24)
                            ' Same normal and plane evaluation as the block branch, with
                            ' t-suffixed variables. A13t and C13t are again reused with changing
                            ' meanings, so the statement order matters.
                            Dim A12t, B12t, C12t, A13t, B13t, C13t, A32t, B32t, C32t, A22t_prim, A23t_prim, B23t_prim As Double
                            A12t = 0
                            B12t = 0
                            C12t = 0
                            A13t = 0
                            A22t_prim = 0
                            A12t = T2.Y - T1.Y
                            B12t = T3.Z - T1.Z
                            C12t = T2.Z - T1.Z
                            C13t = T3.Y - T1.Y

                            A23t_prim = A12t * B12t - C12t * C13t
                            'formula jednadžbe ravnine

                            A13t = T2.X - T1.X
                            A32t = T3.Z - T1.Z
                            C32t = T2.Z - T1.Z
                            C13t = T3.X - T1.X

                            A22t_prim = -1 * (A13t * A32t) + C32t * C13t


                            A32t = 0
                            B32t = 0
                            C32t = 0
                            B13t = 0
                            B23t_prim = 0
                            A13t = T2.X - T1.X
                            B32t = T3.Y - T1.Y
                            C13t = T2.Y - T1.Y
                            B13t = T3.X - T1.X
                            B23t_prim = A13t * B32t - C13t * B13t

                            ' When the three text marks lie on one line in plan view, the Z
                            ' component is zero. The method then leaves without touching
                            ' NumericUpDown3.
                            If B23t_prim = 0 Then
                                Me.Show()
                                Exit Sub
                            End If
                            Dim D__prim As Double
                            D__prim = 0
                            D__prim = 0 - (A23t_prim * (tocka1.X - T1.X) + A22t_prim * (tocka1.Y - T1.Y))


                            ' As in the block branch, the height is T1.Z plus D__prim divided by
                            ' the Z component of the normal, evaluated at tocka1's plan position.
                            Dim T23__prim As Point3d = New Point3d(tocka1.X, tocka1.Y, D__prim / B23t_prim + T1.Z)


                            'dodijeliti z poziciju u numeric up down!!!!
                            NumericUpDown3.Value = Math.Round(CDec(T23__prim.Z), 2)
                            ''sada je to uredeni teren ako to hocemo za ro pikup onda treba od toga odbiti vrijednost iz numeric up down broja 5

                        End If
                        ' The transaction is ended here. The Finally block then calls Dispose
                        ' again on the same object.
                        TR.Commit()
                        TR.Dispose()

                    Finally
                        If TR IsNot Nothing Then
                            TR.Dispose()
                        End If
                    End Try

                ' The first pick failed or was cancelled before any transaction was started, so
                ' only the form is shown again.
                Case PromptStatus.Cancel
                    Me.Show()
                    Exit Sub
                Case PromptStatus.Error
                    Me.Show()
                    Exit Sub
                Case Else
                    Me.Show()
                    Exit Sub

            End Select
        Else
            'dodijeliti z poziciju u numeric up down!!!!
            NumericUpDown3.Value = CDec(CStr(Class_tri.visina_uredenog_terena_3d(tocka1)))
        End If
        ' Reached after a successful pick or after the Class_tri path. Early exits show the form
        ' themselves.
        Me.Show()
    End Sub

    ''' <summary>
    ''' Hides the form and prompts for a point in the drawing with a message asking for ESC. The
    ''' form is shown again whatever the prompt returns.
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        'BUTTON:pikup_racve_point

        Dim doc As Document
        Me.Hide()
        ' Get the current database
        doc = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database
        acCurDb = doc.Database
        Dim pPtRes2 As PromptPointResult
        Dim pPtOpts2 As PromptPointOptions
        pPtOpts2 = New PromptPointOptions("")
        pPtOpts2.Message =
            vbLf & "Pritisnite ESC: "
        ' GetPoint blocks until the user picks, cancels or the prompt fails. Nothing that follows
        ' depends on its status.
        pPtRes2 = doc.Editor.GetPoint(pPtOpts2)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Sets NumericUpDown5 to NumericUpDown3 minus its own current value. With 105.40 and 1.20 it
    ''' becomes 104.20, and a second click gives back 1.20, so repeated clicks alternate. Results
    ''' outside NumericUpDown5's range make the control throw.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        'BUTTON:pikni_vrijednost
        NumericUpDown5.Value = NumericUpDown3.Value - NumericUpDown5.Value
    End Sub

    ''' <summary>
    ''' Configures the controls for the option labelled "Oznaka luka:". It enables GroupBox6 and all
    ''' three of RadioButton14, RadioButton15 and RadioButton16, and disables the RO-related groups
    ''' and options. The handler does not test RadioButton12.Checked, so it also runs when this
    ''' button becomes unchecked. Switching options runs two such handlers, and the final state
    ''' depends on their order.
    ''' </summary>
    Private Sub RadioButton12_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton12.CheckedChanged
        'primjena
        CheckBox5.Enabled = False
        CheckBox5.Checked = False
        Label10.Text = "Oznaka luka:"
        GroupBox6.Enabled = True
        RadioButton14.Enabled = True
        RadioButton15.Enabled = True
        RadioButton16.Enabled = True
        Label9.Enabled = True
        TextBox1.Enabled = True
        ' RadioButton15 is the default choice left selected by all three option handlers.
        RadioButton15.Checked = True

        RadioButton1.Enabled = True
        RadioButton2.Enabled = True
        GroupBox2.Enabled = True

        GroupBox4.Enabled = False
        GroupBox3.Enabled = False
        CheckBox1.Enabled = False
        NumericUpDown1.Enabled = False
        CheckBox2.Enabled = False
        ' CheckBox3 is cleared before it is disabled, so a check from another option cannot remain
        ' set while the user cannot change it.
        CheckBox3.Checked = False
        CheckBox3.Enabled = False


    End Sub

    ''' <summary>
    ''' Configures the controls for the RO option. GroupBox6 and its radio buttons are disabled, and
    ''' the RO groups, naming field and checkboxes are enabled, with RadioButton3 preselected. Like
    ''' the other handlers, it runs on both checking and unchecking.
    ''' </summary>
    Private Sub RadioButton11_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton11.CheckedChanged
        'primjena
        If CheckBox5.Checked = False Then
            Label10.Text = "Naziv RO-a:"
        Else
            Label10.Text = "Naziv slivnika:"
        End If
        GroupBox6.Enabled = False
        RadioButton14.Enabled = False
        RadioButton15.Enabled = False
        RadioButton16.Enabled = False
        Label9.Enabled = False
        TextBox1.Enabled = False
        ' RadioButton15 is still checked even though it was just disabled. Setting Checked works
        ' on a disabled control, so the same default holds for every option.
        RadioButton15.Checked = True

        RadioButton1.Enabled = True
        RadioButton2.Enabled = True
        GroupBox2.Enabled = True

        GroupBox4.Enabled = True
        GroupBox3.Enabled = True
        Label10.Enabled = True
        TextBox3.Enabled = True
        CheckBox1.Enabled = True
        NumericUpDown1.Enabled = True
        CheckBox2.Enabled = True
        CheckBox3.Checked = False
        CheckBox3.Enabled = True
        RadioButton3.Checked = True
        ' CheckBox5 can only be changed while INSERTIRANJE_ro is zero. Its current checked state
        ' is kept either way.
        If INSERTIRANJE_ro = 0 Then
            CheckBox5.Enabled = True
        Else
            CheckBox5.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Configures the controls for the option labelled "Oznaka racve:". Within GroupBox6 only
    ''' RadioButton15 stays enabled and is selected, and the RO-related groups are disabled.
    ''' </summary>
    Private Sub RadioButton13_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton13.CheckedChanged
        'primjena
        CheckBox5.Enabled = False
        CheckBox5.Checked = False
        Label10.Text = "Oznaka racve:"
        GroupBox6.Enabled = True
        RadioButton14.Enabled = False
        RadioButton15.Enabled = True
        RadioButton16.Enabled = False
        Label9.Enabled = True
        TextBox1.Enabled = True
        RadioButton15.Checked = True

        RadioButton1.Enabled = True
        RadioButton2.Enabled = True
        GroupBox2.Enabled = True

        GroupBox4.Enabled = False
        GroupBox3.Enabled = False
        CheckBox1.Enabled = False
        NumericUpDown1.Enabled = False
        CheckBox2.Enabled = False
        ' Unlike the option labelled "Oznaka luka:", this option forces CheckBox3 on and then
        ' locks it, so the checked state cannot be changed while this option is active.
        CheckBox3.Checked = True
        CheckBox3.Enabled = False


    End Sub

End Class
