' Stand-in of the CAD program's managed API (Windows), the part that the palettes need beyond the core
' (005's node palette, and 001's sewer palette with MinevoWindows.vb): a palette set, here a real tool
' window on the X display holding the plug-in's control. Docked to a side, it stands at that side of
' the screen; closed by the user, it is hidden, as the CAD's are.
#If ACAD Then
Namespace Autodesk.AutoCAD.Windows
#Else
Namespace Bricscad.Windows
#End If

    Public Enum DockSides
        None = 0
        Left = 1
        Right = 2
        Top = 4
        Bottom = 8
    End Enum

    Partial Public Class PaletteSet
        Private ReadOnly form As New System.Windows.Forms.Form

        Public Sub New(name As String)
            form.Text = name
            form.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
            form.ShowInTaskbar = False
            form.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            AddHandler form.FormClosing, Sub(s, e)
                                             If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then e.Cancel = True : form.Hide()
                                         End Sub
        End Sub

        Public Property Dock As DockSides

        Public Property Size As System.Drawing.Size
            Get
                Return form.Size
            End Get
            Set(value As System.Drawing.Size)
                form.Size = value
            End Set
        End Property

        ''' <summary>The palette's control fills the window. Mono scales the control's children with its
        ''' font (AutoScaleMode Font) but not its maximum size, which then holds the control smaller than
        ''' they need: the control and the window grow to hold them, with the margins of their left and top.</summary>
        Public Sub Add(name As String, control As System.Windows.Forms.Control)
            Dim children = control.Controls.Cast(Of System.Windows.Forms.Control)()
            If children.Any() Then
                Dim fit As New System.Drawing.Size(Math.Max(control.Width, children.Max(Function(c) c.Right) + children.Min(Function(c) c.Left)),
                                                   Math.Max(control.Height, children.Max(Function(c) c.Bottom) + children.Min(Function(c) c.Top)))
                If Not control.MaximumSize.IsEmpty Then control.MaximumSize = fit
                form.ClientSize = New System.Drawing.Size(Math.Max(form.ClientSize.Width, fit.Width), Math.Max(form.ClientSize.Height, fit.Height))
            End If
            control.Dock = System.Windows.Forms.DockStyle.Fill
            form.Controls.Add(control)
        End Sub

        Public Property Visible As Boolean
            Get
                Return form.Visible
            End Get
            Set(value As Boolean)
                If Not value Then form.Hide() : Return
                Dim area = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
                Select Case Dock And DockEnabled
                    Case DockSides.Left, DockSides.Top : form.Location = area.Location
                    Case DockSides.Right : form.Location = New System.Drawing.Point(area.Right - form.Width, area.Top)
                    Case DockSides.Bottom : form.Location = New System.Drawing.Point(area.Left, area.Bottom - form.Height)
                End Select
                form.Show()
                If KeepFocus Then form.Activate()
            End Set
        End Property
    End Class

End Namespace
