<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_h1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Cijev = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OdOkna = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DoOkna = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Materijal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IDOD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Duljina = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Pad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Povrsina = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Stupac8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Protok = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ispunjenost = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Brzina = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Kanal:"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(60, 12)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(250, 21)
        Me.ComboBox1.TabIndex = 1
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Cijev, Me.OdOkna, Me.DoOkna, Me.Materijal, Me.IDOD, Me.Duljina, Me.Pad, Me.Povrsina, Me.Stupac8, Me.Protok, Me.DN, Me.Ispunjenost, Me.Brzina})
        Me.DataGridView1.Location = New System.Drawing.Point(12, 42)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.Size = New System.Drawing.Size(860, 300)
        Me.DataGridView1.TabIndex = 2
        '
        'Cijev
        '
        Me.Cijev.HeaderText = "Cijev"
        Me.Cijev.Name = "Cijev"
        Me.Cijev.ReadOnly = True
        Me.Cijev.Width = 65
        '
        'OdOkna
        '
        Me.OdOkna.HeaderText = "Od okna"
        Me.OdOkna.Name = "OdOkna"
        Me.OdOkna.ReadOnly = True
        Me.OdOkna.Width = 65
        '
        'DoOkna
        '
        Me.DoOkna.HeaderText = "Do okna"
        Me.DoOkna.Name = "DoOkna"
        Me.DoOkna.ReadOnly = True
        Me.DoOkna.Width = 65
        '
        'Materijal
        '
        Me.Materijal.HeaderText = "Materijal"
        Me.Materijal.Name = "Materijal"
        Me.Materijal.ReadOnly = True
        Me.Materijal.Width = 65
        '
        'IDOD
        '
        Me.IDOD.HeaderText = "ID/OD"
        Me.IDOD.Name = "IDOD"
        Me.IDOD.ReadOnly = True
        Me.IDOD.Width = 65
        '
        'Duljina
        '
        Me.Duljina.HeaderText = "L [m]"
        Me.Duljina.Name = "Duljina"
        Me.Duljina.ReadOnly = True
        Me.Duljina.Width = 65
        '
        'Pad
        '
        Me.Pad.HeaderText = "Pad [%]"
        Me.Pad.Name = "Pad"
        Me.Pad.ReadOnly = True
        Me.Pad.Width = 65
        '
        'Povrsina
        '
        Me.Povrsina.HeaderText = "A [ha]"
        Me.Povrsina.Name = "Povrsina"
        Me.Povrsina.Width = 65
        '
        'Stupac8
        '
        Me.Stupac8.HeaderText = "c"
        Me.Stupac8.Name = "Stupac8"
        Me.Stupac8.Width = 65
        '
        'Protok
        '
        Me.Protok.HeaderText = "Q [l/s]"
        Me.Protok.Name = "Protok"
        Me.Protok.ReadOnly = True
        Me.Protok.Width = 65
        '
        'DN
        '
        Me.DN.HeaderText = "DN"
        Me.DN.Name = "DN"
        Me.DN.Width = 65
        '
        'Ispunjenost
        '
        Me.Ispunjenost.HeaderText = "h/D [%]"
        Me.Ispunjenost.Name = "Ispunjenost"
        Me.Ispunjenost.ReadOnly = True
        Me.Ispunjenost.Width = 65
        '
        'Brzina
        '
        Me.Brzina.HeaderText = "v [m/s]"
        Me.Brzina.Name = "Brzina"
        Me.Brzina.ReadOnly = True
        Me.Brzina.Width = 65
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 352)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 34)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Zatvori"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(767, 352)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(105, 34)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Dimenzioniraj"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Form_h1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 398)
        Me.ControlBox = False
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "Form_h1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "HIDRAULIKA I RELACIJE (2/3) - oborinska odvodnja"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Cijev As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OdOkna As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DoOkna As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Materijal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IDOD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Duljina As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Pad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Povrsina As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Stupac8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Protok As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Ispunjenost As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Brzina As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
