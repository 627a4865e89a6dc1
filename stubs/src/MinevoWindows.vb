' Stand-in of the CAD program's managed API (Windows), the part that 001's sewer network needs beyond
' 005's: the palette's minimum size, the sides it may dock to and keeping the focus when shown, and the
' CAD's colour dialog, a real dialog on the X display choosing an AutoCAD Color Index (1-255).
#If ACAD Then
Imports CadColor = Autodesk.AutoCAD.Colors.Color
Imports CadColorMethod = Autodesk.AutoCAD.Colors.ColorMethod
Namespace Autodesk.AutoCAD.Windows
#Else
Imports CadColor = Teigha.Colors.Color
Imports CadColorMethod = Teigha.Colors.ColorMethod
Namespace Bricscad.Windows
#End If

    Partial Public Class PaletteSet
        Public Property DockEnabled As DockSides = DockSides.Left Or DockSides.Right Or DockSides.Top Or DockSides.Bottom
        ''' <summary>Shown, the palette takes the focus.</summary>
        Public Property KeepFocus As Boolean

        Public Property MinimumSize As System.Drawing.Size
            Get
                Return form.MinimumSize
            End Get
            Set(value As System.Drawing.Size)
                form.MinimumSize = value
            End Set
        End Property
    End Class

    Public Class ColorDialog
        Inherits System.Windows.Forms.Form
        Private ReadOnly index As New System.Windows.Forms.NumericUpDown With {.Minimum = 1, .Maximum = 255, .Value = 7, .Location = New System.Drawing.Point(12, 12)}
        Private ReadOnly colorName As New System.Windows.Forms.Label With {.Location = New System.Drawing.Point(140, 14), .AutoSize = True}

        Public Sub New()
            Text = "Select Color"
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            ClientSize = New System.Drawing.Size(280, 80)
            Dim ok As New System.Windows.Forms.Button With {.Text = "OK", .DialogResult = System.Windows.Forms.DialogResult.OK, .Location = New System.Drawing.Point(112, 45)}
            Dim cancel As New System.Windows.Forms.Button With {.Text = "Cancel", .DialogResult = System.Windows.Forms.DialogResult.Cancel, .Location = New System.Drawing.Point(195, 45)}
            Controls.AddRange({index, colorName, ok, cancel})
            AcceptButton = ok : CancelButton = cancel
            AddHandler index.ValueChanged, Sub() colorName.Text = Color.ColorNameForDisplay
            colorName.Text = Color.ColorNameForDisplay
        End Sub

        ''' <summary>The colour chosen; one outside 1-255 (ByLayer, ByBlock) shows as 7.</summary>
        Public Property Color As CadColor
            Get
                Return CadColor.FromColorIndex(CadColorMethod.ByAci, CShort(index.Value))
            End Get
            Set(value As CadColor)
                index.Value = If(value.ColorIndex >= 1 AndAlso value.ColorIndex <= 255, value.ColorIndex, 7)
            End Set
        End Property
    End Class

End Namespace
