Partial Class UserControl1
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UserControl1))
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.IzradiKanalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IzradiProfilToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZumirajKanalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZumirajProfilToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ObrisiKanalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ObrisiProfilToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PostavkeKanalaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PaligasiKanalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrikaziKanalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button25 = New System.Windows.Forms.Button()
        Me.Button26 = New System.Windows.Forms.Button()
        Me.Button27 = New System.Windows.Forms.Button()
        Me.Button28 = New System.Windows.Forms.Button()
        Me.Button32 = New System.Windows.Forms.Button()
        Me.Button29 = New System.Windows.Forms.Button()
        Me.Button31 = New System.Windows.Forms.Button()
        Me.Button30 = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Button48 = New System.Windows.Forms.Button()
        Me.Button40 = New System.Windows.Forms.Button()
        Me.Button47 = New System.Windows.Forms.Button()
        Me.Button33 = New System.Windows.Forms.Button()
        Me.Button46 = New System.Windows.Forms.Button()
        Me.Button39 = New System.Windows.Forms.Button()
        Me.Button45 = New System.Windows.Forms.Button()
        Me.Button34 = New System.Windows.Forms.Button()
        Me.Button44 = New System.Windows.Forms.Button()
        Me.Button38 = New System.Windows.Forms.Button()
        Me.Button43 = New System.Windows.Forms.Button()
        Me.Button35 = New System.Windows.Forms.Button()
        Me.Button42 = New System.Windows.Forms.Button()
        Me.Button37 = New System.Windows.Forms.Button()
        Me.Button41 = New System.Windows.Forms.Button()
        Me.Button36 = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.NumericUpDown7 = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NumericUpDown6 = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.NumericUpDown5 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown4 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown3 = New System.Windows.Forms.NumericUpDown()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.NumericUpDown8 = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.NumericUpDown9 = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Button65 = New System.Windows.Forms.Button()
        Me.Button64 = New System.Windows.Forms.Button()
        Me.Button63 = New System.Windows.Forms.Button()
        Me.Button62 = New System.Windows.Forms.Button()
        Me.Button61 = New System.Windows.Forms.Button()
        Me.Button60 = New System.Windows.Forms.Button()
        Me.Button59 = New System.Windows.Forms.Button()
        Me.Button58 = New System.Windows.Forms.Button()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Button73 = New System.Windows.Forms.Button()
        Me.Button74 = New System.Windows.Forms.Button()
        Me.Button77 = New System.Windows.Forms.Button()
        Me.Button76 = New System.Windows.Forms.Button()
        Me.Button75 = New System.Windows.Forms.Button()
        Me.Button72 = New System.Windows.Forms.Button()
        Me.Button71 = New System.Windows.Forms.Button()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.Button70 = New System.Windows.Forms.Button()
        Me.Button69 = New System.Windows.Forms.Button()
        Me.Button68 = New System.Windows.Forms.Button()
        Me.Button67 = New System.Windows.Forms.Button()
        Me.Button66 = New System.Windows.Forms.Button()
        Me.Button57 = New System.Windows.Forms.Button()
        Me.Button56 = New System.Windows.Forms.Button()
        Me.Button55 = New System.Windows.Forms.Button()
        Me.Button54 = New System.Windows.Forms.Button()
        Me.Button53 = New System.Windows.Forms.Button()
        Me.Button52 = New System.Windows.Forms.Button()
        Me.Button51 = New System.Windows.Forms.Button()
        Me.Button50 = New System.Windows.Forms.Button()
        Me.Button49 = New System.Windows.Forms.Button()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.NumericUpDown7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.NumericUpDown8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox7.SuspendLayout()
        CType(Me.NumericUpDown9, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox8.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.ListView1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ListView1.FullRowSelect = True
        Me.ListView1.GridLines = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(3, 77)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(261, 215)
        Me.ListView1.TabIndex = 32
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Br:"
        Me.ColumnHeader1.Width = 50
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Naziv:"
        Me.ColumnHeader2.Width = 100
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Tip:"
        Me.ColumnHeader3.Width = 70
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IzradiKanalToolStripMenuItem, Me.IzradiProfilToolStripMenuItem, Me.ZumirajKanalToolStripMenuItem, Me.ZumirajProfilToolStripMenuItem, Me.ObrisiKanalToolStripMenuItem, Me.ObrisiProfilToolStripMenuItem, Me.PostavkeKanalaToolStripMenuItem, Me.PaligasiKanalToolStripMenuItem, Me.PrikaziKanalToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.ShowImageMargin = False
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(138, 202)
        '
        'IzradiKanalToolStripMenuItem
        '
        Me.IzradiKanalToolStripMenuItem.Name = "IzradiKanalToolStripMenuItem"
        Me.IzradiKanalToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.IzradiKanalToolStripMenuItem.Text = "Izradi novi  kanal"
        '
        'IzradiProfilToolStripMenuItem
        '
        Me.IzradiProfilToolStripMenuItem.Name = "IzradiProfilToolStripMenuItem"
        Me.IzradiProfilToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.IzradiProfilToolStripMenuItem.Text = "Izradi profil"
        '
        'ZumirajKanalToolStripMenuItem
        '
        Me.ZumirajKanalToolStripMenuItem.Name = "ZumirajKanalToolStripMenuItem"
        Me.ZumirajKanalToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.ZumirajKanalToolStripMenuItem.Text = "Zumiraj na kanal"
        '
        'ZumirajProfilToolStripMenuItem
        '
        Me.ZumirajProfilToolStripMenuItem.Name = "ZumirajProfilToolStripMenuItem"
        Me.ZumirajProfilToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.ZumirajProfilToolStripMenuItem.Text = "Zumiraj na profil"
        '
        'ObrisiKanalToolStripMenuItem
        '
        Me.ObrisiKanalToolStripMenuItem.Name = "ObrisiKanalToolStripMenuItem"
        Me.ObrisiKanalToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.ObrisiKanalToolStripMenuItem.Text = "Obrisi kanal"
        '
        'ObrisiProfilToolStripMenuItem
        '
        Me.ObrisiProfilToolStripMenuItem.Name = "ObrisiProfilToolStripMenuItem"
        Me.ObrisiProfilToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.ObrisiProfilToolStripMenuItem.Text = "Obrisi profil"
        '
        'PostavkeKanalaToolStripMenuItem
        '
        Me.PostavkeKanalaToolStripMenuItem.Name = "PostavkeKanalaToolStripMenuItem"
        Me.PostavkeKanalaToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.PostavkeKanalaToolStripMenuItem.Text = "Postavke kanala"
        '
        'PaligasiKanalToolStripMenuItem
        '
        Me.PaligasiKanalToolStripMenuItem.Name = "PaligasiKanalToolStripMenuItem"
        Me.PaligasiKanalToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.PaligasiKanalToolStripMenuItem.Text = "Sakrij kanal"
        '
        'PrikaziKanalToolStripMenuItem
        '
        Me.PrikaziKanalToolStripMenuItem.Name = "PrikaziKanalToolStripMenuItem"
        Me.PrikaziKanalToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.PrikaziKanalToolStripMenuItem.Text = "Prikazi kanal"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(28, 13)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "Alat:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBox7)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown2)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown1)
        Me.GroupBox1.Controls.Add(Me.CheckBox2)
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 172)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(94, 123)
        Me.GroupBox1.TabIndex = 34
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Visible = False
        '
        'CheckBox7
        '
        Me.CheckBox7.AutoSize = True
        Me.CheckBox7.Checked = True
        Me.CheckBox7.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox7.Enabled = False
        Me.CheckBox7.Location = New System.Drawing.Point(9, 102)
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Size = New System.Drawing.Size(63, 17)
        Me.CheckBox7.TabIndex = 4
        Me.CheckBox7.Text = "DN/OD"
        Me.CheckBox7.UseVisualStyleBackColor = True
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.DecimalPlaces = 2
        Me.NumericUpDown2.Location = New System.Drawing.Point(9, 77)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(67, 20)
        Me.NumericUpDown2.TabIndex = 3
        Me.NumericUpDown2.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.DecimalPlaces = 2
        Me.NumericUpDown1.Location = New System.Drawing.Point(9, 33)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {35999, 0, 0, 131072})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(68, 20)
        Me.NumericUpDown1.TabIndex = 2
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(10, 58)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(75, 17)
        Me.CheckBox2.TabIndex = 1
        Me.CheckBox2.Text = "Duljina [m]"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(9, 13)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(55, 17)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "Kut [°]"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button25)
        Me.GroupBox2.Controls.Add(Me.Button26)
        Me.GroupBox2.Controls.Add(Me.Button27)
        Me.GroupBox2.Controls.Add(Me.Button28)
        Me.GroupBox2.Controls.Add(Me.Button32)
        Me.GroupBox2.Controls.Add(Me.Button29)
        Me.GroupBox2.Controls.Add(Me.Button31)
        Me.GroupBox2.Controls.Add(Me.Button30)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 380)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(247, 43)
        Me.GroupBox2.TabIndex = 35
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Uzduzni profil"
        '
        'Button25
        '
        Me.Button25.Image = My.Resources.Resources.essuzduzni
        Me.Button25.Location = New System.Drawing.Point(6, 15)
        Me.Button25.Name = "Button25"
        Me.Button25.Size = New System.Drawing.Size(25, 25)
        Me.Button25.TabIndex = 24
        Me.Button25.UseVisualStyleBackColor = True
        '
        'Button26
        '
        Me.Button26.Image = My.Resources.Resources.essmicanjekota
        Me.Button26.Location = New System.Drawing.Point(36, 15)
        Me.Button26.Name = "Button26"
        Me.Button26.Size = New System.Drawing.Size(25, 25)
        Me.Button26.TabIndex = 25
        Me.Button26.UseVisualStyleBackColor = True
        '
        'Button27
        '
        Me.Button27.Image = My.Resources.Resources.essrackota
        Me.Button27.Location = New System.Drawing.Point(66, 15)
        Me.Button27.Name = "Button27"
        Me.Button27.Size = New System.Drawing.Size(25, 25)
        Me.Button27.TabIndex = 26
        Me.Button27.UseVisualStyleBackColor = True
        '
        'Button28
        '
        Me.Button28.Image = My.Resources.Resources.essrackota1
        Me.Button28.Location = New System.Drawing.Point(97, 15)
        Me.Button28.Name = "Button28"
        Me.Button28.Size = New System.Drawing.Size(25, 25)
        Me.Button28.TabIndex = 27
        Me.Button28.UseVisualStyleBackColor = True
        '
        'Button32
        '
        Me.Button32.Image = My.Resources.Resources.essbrisprof
        Me.Button32.Location = New System.Drawing.Point(216, 15)
        Me.Button32.Name = "Button32"
        Me.Button32.Size = New System.Drawing.Size(25, 25)
        Me.Button32.TabIndex = 31
        Me.Button32.UseVisualStyleBackColor = True
        '
        'Button29
        '
        Me.Button29.Image = My.Resources.Resources.essspeckota
        Me.Button29.Location = New System.Drawing.Point(127, 15)
        Me.Button29.Name = "Button29"
        Me.Button29.Size = New System.Drawing.Size(25, 25)
        Me.Button29.TabIndex = 28
        Me.Button29.UseVisualStyleBackColor = True
        '
        'Button31
        '
        Me.Button31.Image = My.Resources.Resources.essmicprof
        Me.Button31.Location = New System.Drawing.Point(188, 15)
        Me.Button31.Name = "Button31"
        Me.Button31.Size = New System.Drawing.Size(23, 25)
        Me.Button31.TabIndex = 30
        Me.Button31.UseVisualStyleBackColor = True
        '
        'Button30
        '
        Me.Button30.Image = My.Resources.Resources.essposprof
        Me.Button30.Location = New System.Drawing.Point(158, 15)
        Me.Button30.Name = "Button30"
        Me.Button30.Size = New System.Drawing.Size(25, 25)
        Me.Button30.TabIndex = 29
        Me.Button30.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Button48)
        Me.GroupBox3.Controls.Add(Me.Button40)
        Me.GroupBox3.Controls.Add(Me.Button47)
        Me.GroupBox3.Controls.Add(Me.Button33)
        Me.GroupBox3.Controls.Add(Me.Button46)
        Me.GroupBox3.Controls.Add(Me.Button39)
        Me.GroupBox3.Controls.Add(Me.Button45)
        Me.GroupBox3.Controls.Add(Me.Button34)
        Me.GroupBox3.Controls.Add(Me.Button44)
        Me.GroupBox3.Controls.Add(Me.Button38)
        Me.GroupBox3.Controls.Add(Me.Button43)
        Me.GroupBox3.Controls.Add(Me.Button35)
        Me.GroupBox3.Controls.Add(Me.Button42)
        Me.GroupBox3.Controls.Add(Me.Button37)
        Me.GroupBox3.Controls.Add(Me.Button41)
        Me.GroupBox3.Controls.Add(Me.Button36)
        Me.GroupBox3.Location = New System.Drawing.Point(11, 474)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(247, 76)
        Me.GroupBox3.TabIndex = 36
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Geomodul"
        '
        'Button48
        '
        Me.Button48.Image = My.Resources.Resources.t7d
        Me.Button48.Location = New System.Drawing.Point(216, 44)
        Me.Button48.Name = "Button48"
        Me.Button48.Size = New System.Drawing.Size(25, 25)
        Me.Button48.TabIndex = 44
        Me.Button48.UseVisualStyleBackColor = True
        '
        'Button40
        '
        Me.Button40.Image = My.Resources.Resources.esstriangppfm
        Me.Button40.Location = New System.Drawing.Point(216, 16)
        Me.Button40.Name = "Button40"
        Me.Button40.Size = New System.Drawing.Size(25, 25)
        Me.Button40.TabIndex = 44
        Me.Button40.UseVisualStyleBackColor = True
        '
        'Button47
        '
        Me.Button47.Image = My.Resources.Resources.essgetatt
        Me.Button47.Location = New System.Drawing.Point(187, 44)
        Me.Button47.Name = "Button47"
        Me.Button47.Size = New System.Drawing.Size(25, 25)
        Me.Button47.TabIndex = 43
        Me.Button47.UseVisualStyleBackColor = True
        '
        'Button33
        '
        Me.Button33.Image = My.Resources.Resources.esstriangu
        Me.Button33.Location = New System.Drawing.Point(6, 16)
        Me.Button33.Name = "Button33"
        Me.Button33.Size = New System.Drawing.Size(25, 25)
        Me.Button33.TabIndex = 37
        Me.Button33.UseVisualStyleBackColor = True
        '
        'Button46
        '
        Me.Button46.Image = My.Resources.Resources.essgt
        Me.Button46.Location = New System.Drawing.Point(158, 44)
        Me.Button46.Name = "Button46"
        Me.Button46.Size = New System.Drawing.Size(25, 25)
        Me.Button46.TabIndex = 42
        Me.Button46.UseVisualStyleBackColor = True
        '
        'Button39
        '
        Me.Button39.Image = My.Resources.Resources.esstriangpblok
        Me.Button39.Location = New System.Drawing.Point(186, 16)
        Me.Button39.Name = "Button39"
        Me.Button39.Size = New System.Drawing.Size(25, 25)
        Me.Button39.TabIndex = 43
        Me.Button39.UseVisualStyleBackColor = True
        '
        'Button45
        '
        Me.Button45.Image = My.Resources.Resources.essgeowms
        Me.Button45.Location = New System.Drawing.Point(127, 44)
        Me.Button45.Name = "Button45"
        Me.Button45.Size = New System.Drawing.Size(25, 25)
        Me.Button45.TabIndex = 41
        Me.Button45.UseVisualStyleBackColor = True
        '
        'Button34
        '
        Me.Button34.Image = My.Resources.Resources.esstriangutekst
        Me.Button34.Location = New System.Drawing.Point(36, 16)
        Me.Button34.Name = "Button34"
        Me.Button34.Size = New System.Drawing.Size(25, 25)
        Me.Button34.TabIndex = 38
        Me.Button34.UseVisualStyleBackColor = True
        '
        'Button44
        '
        Me.Button44.Image = My.Resources.Resources.essobrisidtm
        Me.Button44.Location = New System.Drawing.Point(97, 44)
        Me.Button44.Name = "Button44"
        Me.Button44.Size = New System.Drawing.Size(25, 25)
        Me.Button44.TabIndex = 40
        Me.Button44.UseVisualStyleBackColor = True
        '
        'Button38
        '
        Me.Button38.Image = My.Resources.Resources.esstriangptekst
        Me.Button38.Location = New System.Drawing.Point(158, 16)
        Me.Button38.Name = "Button38"
        Me.Button38.Size = New System.Drawing.Size(25, 25)
        Me.Button38.TabIndex = 42
        Me.Button38.UseVisualStyleBackColor = True
        '
        'Button43
        '
        Me.Button43.Image = My.Resources.Resources.esssakrijdtm
        Me.Button43.Location = New System.Drawing.Point(66, 44)
        Me.Button43.Name = "Button43"
        Me.Button43.Size = New System.Drawing.Size(25, 25)
        Me.Button43.TabIndex = 39
        Me.Button43.UseVisualStyleBackColor = True
        '
        'Button35
        '
        Me.Button35.Image = My.Resources.Resources.esstriangublok
        Me.Button35.Location = New System.Drawing.Point(66, 16)
        Me.Button35.Name = "Button35"
        Me.Button35.Size = New System.Drawing.Size(25, 25)
        Me.Button35.TabIndex = 39
        Me.Button35.UseVisualStyleBackColor = True
        '
        'Button42
        '
        Me.Button42.Image = My.Resources.Resources.essprikazidtm
        Me.Button42.Location = New System.Drawing.Point(36, 44)
        Me.Button42.Name = "Button42"
        Me.Button42.Size = New System.Drawing.Size(25, 25)
        Me.Button42.TabIndex = 38
        Me.Button42.UseVisualStyleBackColor = True
        '
        'Button37
        '
        Me.Button37.Image = My.Resources.Resources.esstriangp
        Me.Button37.Location = New System.Drawing.Point(127, 16)
        Me.Button37.Name = "Button37"
        Me.Button37.Size = New System.Drawing.Size(25, 25)
        Me.Button37.TabIndex = 41
        Me.Button37.UseVisualStyleBackColor = True
        '
        'Button41
        '
        Me.Button41.Image = My.Resources.Resources.essgeoatt
        Me.Button41.Location = New System.Drawing.Point(6, 44)
        Me.Button41.Name = "Button41"
        Me.Button41.Size = New System.Drawing.Size(25, 25)
        Me.Button41.TabIndex = 37
        Me.Button41.UseVisualStyleBackColor = True
        '
        'Button36
        '
        Me.Button36.Image = My.Resources.Resources.esstriangupfm
        Me.Button36.Location = New System.Drawing.Point(97, 16)
        Me.Button36.Name = "Button36"
        Me.Button36.Size = New System.Drawing.Size(25, 25)
        Me.Button36.TabIndex = 40
        Me.Button36.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.RadioButton4)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.NumericUpDown7)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.NumericUpDown6)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.PictureBox2)
        Me.GroupBox4.Controls.Add(Me.PictureBox1)
        Me.GroupBox4.Controls.Add(Me.NumericUpDown5)
        Me.GroupBox4.Controls.Add(Me.NumericUpDown4)
        Me.GroupBox4.Controls.Add(Me.NumericUpDown3)
        Me.GroupBox4.Controls.Add(Me.RadioButton2)
        Me.GroupBox4.Controls.Add(Me.RadioButton1)
        Me.GroupBox4.Location = New System.Drawing.Point(95, 172)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(169, 123)
        Me.GroupBox4.TabIndex = 37
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(61, 13)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(29, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Cvor"
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New System.Drawing.Point(68, 30)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(14, 13)
        Me.RadioButton4.TabIndex = 14
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(3, 100)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(70, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Deb. stjenke:"
        '
        'NumericUpDown7
        '
        Me.NumericUpDown7.DecimalPlaces = 2
        Me.NumericUpDown7.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NumericUpDown7.Location = New System.Drawing.Point(82, 98)
        Me.NumericUpDown7.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDown7.Name = "NumericUpDown7"
        Me.NumericUpDown7.Size = New System.Drawing.Size(63, 20)
        Me.NumericUpDown7.TabIndex = 12
        Me.NumericUpDown7.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(69, 76)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(23, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "DN"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(1, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(25, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "SN:"
        '
        'NumericUpDown6
        '
        Me.NumericUpDown6.Increment = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NumericUpDown6.Location = New System.Drawing.Point(26, 72)
        Me.NumericUpDown6.Maximum = New Decimal(New Integer() {16, 0, 0, 0})
        Me.NumericUpDown6.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NumericUpDown6.Name = "NumericUpDown6"
        Me.NumericUpDown6.Size = New System.Drawing.Size(40, 20)
        Me.NumericUpDown6.TabIndex = 9
        Me.NumericUpDown6.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(61, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "[cm]"
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.okno
        Me.PictureBox2.Location = New System.Drawing.Point(102, 15)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(25, 25)
        Me.PictureBox2.TabIndex = 7
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.okno1
        Me.PictureBox1.Location = New System.Drawing.Point(25, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(25, 25)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'NumericUpDown5
        '
        Me.NumericUpDown5.Location = New System.Drawing.Point(97, 73)
        Me.NumericUpDown5.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumericUpDown5.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown5.Name = "NumericUpDown5"
        Me.NumericUpDown5.Size = New System.Drawing.Size(48, 20)
        Me.NumericUpDown5.TabIndex = 5
        Me.NumericUpDown5.Value = New Decimal(New Integer() {250, 0, 0, 0})
        '
        'NumericUpDown4
        '
        Me.NumericUpDown4.Location = New System.Drawing.Point(92, 47)
        Me.NumericUpDown4.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NumericUpDown4.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown4.Name = "NumericUpDown4"
        Me.NumericUpDown4.Size = New System.Drawing.Size(53, 20)
        Me.NumericUpDown4.TabIndex = 3
        Me.NumericUpDown4.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'NumericUpDown3
        '
        Me.NumericUpDown3.Location = New System.Drawing.Point(6, 47)
        Me.NumericUpDown3.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NumericUpDown3.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown3.Name = "NumericUpDown3"
        Me.NumericUpDown3.Size = New System.Drawing.Size(52, 20)
        Me.NumericUpDown3.TabIndex = 2
        Me.NumericUpDown3.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(131, 21)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(14, 13)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(8, 21)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(14, 13)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(9, 329)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(107, 17)
        Me.CheckBox3.TabIndex = 43
        Me.CheckBox3.Text = "Ispisuj profil cijevi"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(113, 329)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(74, 17)
        Me.CheckBox4.TabIndex = 44
        Me.CheckBox4.Text = "Mat. cijevi"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Location = New System.Drawing.Point(185, 329)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(41, 17)
        Me.CheckBox5.TabIndex = 45
        Me.CheckBox5.Text = "SN"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Location = New System.Drawing.Point(9, 304)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(53, 17)
        Me.CheckBox6.TabIndex = 47
        Me.CheckBox6.Text = "Tekst"
        Me.CheckBox6.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(228, 303)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(39, 17)
        Me.RadioButton3.TabIndex = 49
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "3D"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(19, 554)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(250, 13)
        Me.Label3.TabIndex = 52
        Me.Label3.Text = "© Copyright 2022, Sample Tools, John Smith"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(82, 572)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(113, 13)
        Me.Label6.TabIndex = 53
        Me.Label6.Text = "www.sample-tools.example"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "esskanal.BMP")
        Me.ImageList1.Images.SetKeyName(1, "essuzduzni.BMP")
        Me.ImageList1.Images.SetKeyName(2, "gasi_kanal.BMP")
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.ComboBox1)
        Me.GroupBox5.Location = New System.Drawing.Point(5, 1)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(105, 38)
        Me.GroupBox5.TabIndex = 55
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Instalacija"
        Me.GroupBox5.Visible = False
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(5, 14)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(94, 21)
        Me.ComboBox1.TabIndex = 0
        Me.ComboBox1.Text = "vodovod"
        Me.ComboBox1.Visible = False
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label8)
        Me.GroupBox6.Controls.Add(Me.NumericUpDown8)
        Me.GroupBox6.Location = New System.Drawing.Point(114, 2)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(91, 38)
        Me.GroupBox6.TabIndex = 56
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Dubina ukopa"
        Me.GroupBox6.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(66, 17)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(21, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "cm"
        Me.Label8.Visible = False
        '
        'NumericUpDown8
        '
        Me.NumericUpDown8.Location = New System.Drawing.Point(6, 15)
        Me.NumericUpDown8.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.NumericUpDown8.Name = "NumericUpDown8"
        Me.NumericUpDown8.Size = New System.Drawing.Size(55, 20)
        Me.NumericUpDown8.TabIndex = 0
        Me.NumericUpDown8.Value = New Decimal(New Integer() {120, 0, 0, 0})
        Me.NumericUpDown8.Visible = False
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.NumericUpDown9)
        Me.GroupBox7.Location = New System.Drawing.Point(209, 3)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(60, 38)
        Me.GroupBox7.TabIndex = 57
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "DN"
        Me.GroupBox7.Visible = False
        '
        'NumericUpDown9
        '
        Me.NumericUpDown9.Location = New System.Drawing.Point(4, 13)
        Me.NumericUpDown9.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumericUpDown9.Name = "NumericUpDown9"
        Me.NumericUpDown9.Size = New System.Drawing.Size(52, 20)
        Me.NumericUpDown9.TabIndex = 0
        Me.NumericUpDown9.Value = New Decimal(New Integer() {20, 0, 0, 0})
        Me.NumericUpDown9.Visible = False
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Button65)
        Me.GroupBox8.Controls.Add(Me.Button64)
        Me.GroupBox8.Controls.Add(Me.Button63)
        Me.GroupBox8.Controls.Add(Me.Button62)
        Me.GroupBox8.Controls.Add(Me.Button61)
        Me.GroupBox8.Controls.Add(Me.Button60)
        Me.GroupBox8.Controls.Add(Me.Button59)
        Me.GroupBox8.Controls.Add(Me.Button58)
        Me.GroupBox8.Location = New System.Drawing.Point(12, 426)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(246, 48)
        Me.GroupBox8.TabIndex = 58
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Poprecni presjeci i dodaci"
        '
        'Button65
        '
        Me.Button65.Image = My.Resources.Resources.esspop8
        Me.Button65.Location = New System.Drawing.Point(216, 17)
        Me.Button65.Name = "Button65"
        Me.Button65.Size = New System.Drawing.Size(25, 25)
        Me.Button65.TabIndex = 59
        Me.Button65.UseVisualStyleBackColor = True
        '
        'Button64
        '
        Me.Button64.Image = My.Resources.Resources.esspop7
        Me.Button64.Location = New System.Drawing.Point(188, 17)
        Me.Button64.Name = "Button64"
        Me.Button64.Size = New System.Drawing.Size(25, 25)
        Me.Button64.TabIndex = 6
        Me.Button64.UseVisualStyleBackColor = True
        '
        'Button63
        '
        Me.Button63.Image = My.Resources.Resources.esspop6
        Me.Button63.Location = New System.Drawing.Point(158, 17)
        Me.Button63.Name = "Button63"
        Me.Button63.Size = New System.Drawing.Size(25, 25)
        Me.Button63.TabIndex = 5
        Me.Button63.UseVisualStyleBackColor = True
        '
        'Button62
        '
        Me.Button62.Image = My.Resources.Resources.esspop5
        Me.Button62.Location = New System.Drawing.Point(127, 17)
        Me.Button62.Name = "Button62"
        Me.Button62.Size = New System.Drawing.Size(25, 25)
        Me.Button62.TabIndex = 4
        Me.Button62.UseVisualStyleBackColor = True
        '
        'Button61
        '
        Me.Button61.Image = My.Resources.Resources.esspop4
        Me.Button61.Location = New System.Drawing.Point(96, 17)
        Me.Button61.Name = "Button61"
        Me.Button61.Size = New System.Drawing.Size(25, 25)
        Me.Button61.TabIndex = 3
        Me.Button61.UseVisualStyleBackColor = True
        '
        'Button60
        '
        Me.Button60.Image = My.Resources.Resources.esspop3
        Me.Button60.Location = New System.Drawing.Point(64, 17)
        Me.Button60.Name = "Button60"
        Me.Button60.Size = New System.Drawing.Size(25, 25)
        Me.Button60.TabIndex = 2
        Me.Button60.UseVisualStyleBackColor = True
        '
        'Button59
        '
        Me.Button59.Image = My.Resources.Resources.esspop2
        Me.Button59.Location = New System.Drawing.Point(35, 17)
        Me.Button59.Name = "Button59"
        Me.Button59.Size = New System.Drawing.Size(25, 25)
        Me.Button59.TabIndex = 1
        Me.Button59.UseVisualStyleBackColor = True
        '
        'Button58
        '
        Me.Button58.Image = My.Resources.Resources.esspop1
        Me.Button58.Location = New System.Drawing.Point(6, 17)
        Me.Button58.Name = "Button58"
        Me.Button58.Size = New System.Drawing.Size(25, 25)
        Me.Button58.TabIndex = 0
        Me.Button58.UseVisualStyleBackColor = True
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "WD16.ico")
        Me.ImageList2.Images.SetKeyName(1, "WD32.ico")
        Me.ImageList2.Images.SetKeyName(2, "WDikona.png")
        Me.ImageList2.Images.SetKeyName(3, "Vikona.png")
        '
        'Button73
        '
        Me.Button73.Location = New System.Drawing.Point(139, 352)
        Me.Button73.Name = "Button73"
        Me.Button73.Size = New System.Drawing.Size(25, 25)
        Me.Button73.TabIndex = 66
        Me.Button73.Text = "E"
        Me.Button73.UseVisualStyleBackColor = True
        '
        'Button74
        '
        Me.Button74.Location = New System.Drawing.Point(168, 352)
        Me.Button74.Name = "Button74"
        Me.Button74.Size = New System.Drawing.Size(25, 25)
        Me.Button74.TabIndex = 67
        Me.Button74.Text = "S"
        Me.Button74.UseVisualStyleBackColor = True
        '
        'Button77
        '
        Me.Button77.Image = My.Resources.Resources.po1
        Me.Button77.Location = New System.Drawing.Point(227, 368)
        Me.Button77.Name = "Button77"
        Me.Button77.Size = New System.Drawing.Size(29, 18)
        Me.Button77.TabIndex = 70
        Me.Button77.UseVisualStyleBackColor = True
        '
        'Button76
        '
        Me.Button76.Image = My.Resources.Resources.essgt3d
        Me.Button76.Location = New System.Drawing.Point(227, 348)
        Me.Button76.Name = "Button76"
        Me.Button76.Size = New System.Drawing.Size(29, 18)
        Me.Button76.TabIndex = 69
        Me.Button76.UseVisualStyleBackColor = True
        '
        'Button75
        '
        Me.Button75.Image = My.Resources.Resources.po2
        Me.Button75.Location = New System.Drawing.Point(227, 329)
        Me.Button75.Name = "Button75"
        Me.Button75.Size = New System.Drawing.Size(29, 18)
        Me.Button75.TabIndex = 68
        Me.Button75.UseVisualStyleBackColor = True
        '
        'Button72
        '
        Me.Button72.ImageIndex = 3
        Me.Button72.ImageList = Me.ImageList2
        Me.Button72.Location = New System.Drawing.Point(198, 352)
        Me.Button72.Name = "Button72"
        Me.Button72.Size = New System.Drawing.Size(25, 25)
        Me.Button72.TabIndex = 65
        Me.Button72.UseVisualStyleBackColor = True
        '
        'Button71
        '
        Me.Button71.Image = My.Resources.Resources.h_san
        Me.Button71.Location = New System.Drawing.Point(109, 352)
        Me.Button71.Name = "Button71"
        Me.Button71.Size = New System.Drawing.Size(25, 25)
        Me.Button71.TabIndex = 64
        Me.Button71.UseVisualStyleBackColor = True
        '
        'Button23
        '
        Me.Button23.Image = My.Resources.Resources.essuvoz
        Me.Button23.Location = New System.Drawing.Point(142, 299)
        Me.Button23.Name = "Button23"
        Me.Button23.Size = New System.Drawing.Size(25, 25)
        Me.Button23.TabIndex = 22
        Me.Button23.UseVisualStyleBackColor = True
        '
        'Button70
        '
        Me.Button70.Image = My.Resources.Resources.h_ob
        Me.Button70.Location = New System.Drawing.Point(79, 352)
        Me.Button70.Name = "Button70"
        Me.Button70.Size = New System.Drawing.Size(25, 25)
        Me.Button70.TabIndex = 63
        Me.Button70.UseVisualStyleBackColor = True
        '
        'Button69
        '
        Me.Button69.Image = My.Resources.Resources.h_ob_san
        Me.Button69.Location = New System.Drawing.Point(48, 352)
        Me.Button69.Name = "Button69"
        Me.Button69.Size = New System.Drawing.Size(25, 25)
        Me.Button69.TabIndex = 62
        Me.Button69.UseVisualStyleBackColor = True
        '
        'Button68
        '
        Me.Button68.Image = My.Resources.Resources.povrsine
        Me.Button68.Location = New System.Drawing.Point(18, 352)
        Me.Button68.Name = "Button68"
        Me.Button68.Size = New System.Drawing.Size(25, 25)
        Me.Button68.TabIndex = 61
        Me.Button68.UseVisualStyleBackColor = True
        '
        'Button67
        '
        Me.Button67.Image = My.Resources.Resources.ESSBRISIPOLY
        Me.Button67.Location = New System.Drawing.Point(199, 300)
        Me.Button67.Name = "Button67"
        Me.Button67.Size = New System.Drawing.Size(25, 25)
        Me.Button67.TabIndex = 60
        Me.Button67.UseVisualStyleBackColor = True
        '
        'Button66
        '
        Me.Button66.Image = My.Resources.Resources.ESSPOLY
        Me.Button66.Location = New System.Drawing.Point(60, 299)
        Me.Button66.Name = "Button66"
        Me.Button66.Size = New System.Drawing.Size(25, 25)
        Me.Button66.TabIndex = 59
        Me.Button66.UseVisualStyleBackColor = True
        '
        'Button57
        '
        Me.Button57.Image = My.Resources.Resources.zoom11
        Me.Button57.Location = New System.Drawing.Point(228, 149)
        Me.Button57.Name = "Button57"
        Me.Button57.Size = New System.Drawing.Size(18, 18)
        Me.Button57.TabIndex = 54
        Me.Button57.UseVisualStyleBackColor = True
        Me.Button57.Visible = False
        '
        'Button56
        '
        Me.Button56.Image = My.Resources.Resources.esstablicaro1
        Me.Button56.Location = New System.Drawing.Point(63, 45)
        Me.Button56.Name = "Button56"
        Me.Button56.Size = New System.Drawing.Size(25, 25)
        Me.Button56.TabIndex = 51
        Me.Button56.UseVisualStyleBackColor = True
        '
        'Button55
        '
        Me.Button55.Image = My.Resources.Resources.esster
        Me.Button55.Location = New System.Drawing.Point(33, 45)
        Me.Button55.Name = "Button55"
        Me.Button55.Size = New System.Drawing.Size(25, 25)
        Me.Button55.TabIndex = 50
        Me.Button55.UseVisualStyleBackColor = True
        '
        'Button54
        '
        Me.Button54.Image = My.Resources.Resources.essrot_kan
        Me.Button54.Location = New System.Drawing.Point(239, 45)
        Me.Button54.Name = "Button54"
        Me.Button54.Size = New System.Drawing.Size(25, 25)
        Me.Button54.TabIndex = 48
        Me.Button54.UseVisualStyleBackColor = True
        '
        'Button53
        '
        Me.Button53.Image = My.Resources.Resources.esstekstoic2
        Me.Button53.Location = New System.Drawing.Point(270, 252)
        Me.Button53.Name = "Button53"
        Me.Button53.Size = New System.Drawing.Size(25, 25)
        Me.Button53.TabIndex = 46
        Me.Button53.UseVisualStyleBackColor = True
        '
        'Button52
        '
        Me.Button52.Image = My.Resources.Resources.esster1
        Me.Button52.Location = New System.Drawing.Point(3, 45)
        Me.Button52.Name = "Button52"
        Me.Button52.Size = New System.Drawing.Size(25, 25)
        Me.Button52.TabIndex = 42
        Me.Button52.UseVisualStyleBackColor = True
        '
        'Button51
        '
        Me.Button51.Image = My.Resources.Resources.gumb
        Me.Button51.Location = New System.Drawing.Point(182, 45)
        Me.Button51.Name = "Button51"
        Me.Button51.Size = New System.Drawing.Size(25, 25)
        Me.Button51.TabIndex = 41
        Me.Button51.UseVisualStyleBackColor = True
        '
        'Button50
        '
        Me.Button50.Image = My.Resources.Resources.refresh1
        Me.Button50.Location = New System.Drawing.Point(153, 45)
        Me.Button50.Name = "Button50"
        Me.Button50.Size = New System.Drawing.Size(25, 25)
        Me.Button50.TabIndex = 40
        Me.Button50.UseVisualStyleBackColor = True
        '
        'Button49
        '
        Me.Button49.Image = My.Resources.Resources.zoom1
        Me.Button49.Location = New System.Drawing.Point(198, 149)
        Me.Button49.Name = "Button49"
        Me.Button49.Size = New System.Drawing.Size(18, 18)
        Me.Button49.TabIndex = 39
        Me.Button49.UseVisualStyleBackColor = True
        Me.Button49.Visible = False
        '
        'Button24
        '
        Me.Button24.Image = My.Resources.Resources.reg
        Me.Button24.Location = New System.Drawing.Point(211, 45)
        Me.Button24.Name = "Button24"
        Me.Button24.Size = New System.Drawing.Size(25, 25)
        Me.Button24.TabIndex = 23
        Me.Button24.UseVisualStyleBackColor = True
        '
        'Button22
        '
        Me.Button22.Image = My.Resources.Resources.flip_trokut
        Me.Button22.Location = New System.Drawing.Point(171, 299)
        Me.Button22.Name = "Button22"
        Me.Button22.Size = New System.Drawing.Size(25, 25)
        Me.Button22.TabIndex = 21
        Me.Button22.UseVisualStyleBackColor = True
        '
        'Button21
        '
        Me.Button21.Image = My.Resources.Resources.esscopy
        Me.Button21.Location = New System.Drawing.Point(114, 299)
        Me.Button21.Name = "Button21"
        Me.Button21.Size = New System.Drawing.Size(25, 25)
        Me.Button21.TabIndex = 20
        Me.Button21.UseVisualStyleBackColor = True
        '
        'Button20
        '
        Me.Button20.Image = My.Resources.Resources.esspostavke
        Me.Button20.Location = New System.Drawing.Point(270, 13)
        Me.Button20.Name = "Button20"
        Me.Button20.Size = New System.Drawing.Size(25, 25)
        Me.Button20.TabIndex = 19
        Me.Button20.UseVisualStyleBackColor = True
        '
        'Button19
        '
        Me.Button19.Image = My.Resources.Resources.essspecmat
        Me.Button19.Location = New System.Drawing.Point(270, 518)
        Me.Button19.Name = "Button19"
        Me.Button19.Size = New System.Drawing.Size(25, 25)
        Me.Button19.TabIndex = 18
        Me.Button19.UseVisualStyleBackColor = True
        '
        'Button18
        '
        Me.Button18.Image = My.Resources.Resources.essstaticki
        Me.Button18.Location = New System.Drawing.Point(87, 299)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(25, 25)
        Me.Button18.TabIndex = 17
        Me.Button18.UseVisualStyleBackColor = True
        '
        'Button17
        '
        Me.Button17.Image = My.Resources.Resources.essbojascijev
        Me.Button17.Location = New System.Drawing.Point(124, 45)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(25, 25)
        Me.Button17.TabIndex = 16
        Me.Button17.UseVisualStyleBackColor = True
        '
        'Button16
        '
        Me.Button16.Image = My.Resources.Resources.essboja
        Me.Button16.Location = New System.Drawing.Point(93, 45)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(25, 25)
        Me.Button16.TabIndex = 15
        Me.Button16.UseVisualStyleBackColor = True
        '
        'Button15
        '
        Me.Button15.Image = My.Resources.Resources.essiskop
        Me.Button15.Location = New System.Drawing.Point(270, 491)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(25, 25)
        Me.Button15.TabIndex = 14
        Me.Button15.UseVisualStyleBackColor = True
        '
        'Button14
        '
        Me.Button14.Image = My.Resources.Resources.esstablicaro
        Me.Button14.Location = New System.Drawing.Point(270, 462)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(25, 25)
        Me.Button14.TabIndex = 13
        Me.Button14.UseVisualStyleBackColor = True
        '
        'Button13
        '
        Me.Button13.Image = My.Resources.Resources.essbrisokna
        Me.Button13.Location = New System.Drawing.Point(270, 432)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(25, 25)
        Me.Button13.TabIndex = 12
        Me.Button13.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.Image = My.Resources.Resources.esskanalbris
        Me.Button12.Location = New System.Drawing.Point(270, 403)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(25, 25)
        Me.Button12.TabIndex = 11
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Image = My.Resources.Resources.essrot
        Me.Button11.Location = New System.Drawing.Point(270, 374)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(25, 25)
        Me.Button11.TabIndex = 10
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Image = My.Resources.Resources.essmicanje
        Me.Button10.Location = New System.Drawing.Point(270, 344)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(25, 25)
        Me.Button10.TabIndex = 9
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Image = My.Resources.Resources.essspec
        Me.Button9.Location = New System.Drawing.Point(270, 314)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(25, 25)
        Me.Button9.TabIndex = 8
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Image = My.Resources.Resources.esstekst
        Me.Button8.Location = New System.Drawing.Point(270, 284)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(25, 25)
        Me.Button8.TabIndex = 7
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Image = My.Resources.Resources.esstekstoic
        Me.Button7.Location = New System.Drawing.Point(270, 222)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(25, 25)
        Me.Button7.TabIndex = 6
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Image = My.Resources.Resources.esscijev1
        Me.Button6.Location = New System.Drawing.Point(270, 193)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(25, 25)
        Me.Button6.TabIndex = 5
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Image = My.Resources.Resources.esscijev
        Me.Button5.Location = New System.Drawing.Point(270, 163)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(25, 25)
        Me.Button5.TabIndex = 4
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Image = My.Resources.Resources.essrekonekt
        Me.Button4.Location = New System.Drawing.Point(270, 133)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(25, 25)
        Me.Button4.TabIndex = 3
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Image = My.Resources.Resources.essprokna
        Me.Button3.Location = New System.Drawing.Point(270, 104)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(25, 25)
        Me.Button3.TabIndex = 2
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Image = My.Resources.Resources.essinsro
        Me.Button2.Location = New System.Drawing.Point(270, 77)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(25, 25)
        Me.Button2.TabIndex = 1
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Image = My.Resources.Resources.esskanal
        Me.Button1.Location = New System.Drawing.Point(270, 46)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(25, 25)
        Me.Button1.TabIndex = 0
        Me.Button1.UseVisualStyleBackColor = True
        '
        'UserControl1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.Button77)
        Me.Controls.Add(Me.Button76)
        Me.Controls.Add(Me.Button75)
        Me.Controls.Add(Me.Button74)
        Me.Controls.Add(Me.Button73)
        Me.Controls.Add(Me.Button72)
        Me.Controls.Add(Me.Button71)
        Me.Controls.Add(Me.Button23)
        Me.Controls.Add(Me.Button70)
        Me.Controls.Add(Me.Button69)
        Me.Controls.Add(Me.Button68)
        Me.Controls.Add(Me.Button67)
        Me.Controls.Add(Me.Button66)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button57)
        Me.Controls.Add(Me.Button56)
        Me.Controls.Add(Me.Button55)
        Me.Controls.Add(Me.RadioButton3)
        Me.Controls.Add(Me.Button54)
        Me.Controls.Add(Me.CheckBox6)
        Me.Controls.Add(Me.Button53)
        Me.Controls.Add(Me.CheckBox5)
        Me.Controls.Add(Me.CheckBox4)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.Button52)
        Me.Controls.Add(Me.Button51)
        Me.Controls.Add(Me.Button50)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Button49)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Button24)
        Me.Controls.Add(Me.Button22)
        Me.Controls.Add(Me.Button21)
        Me.Controls.Add(Me.Button20)
        Me.Controls.Add(Me.Button19)
        Me.Controls.Add(Me.Button18)
        Me.Controls.Add(Me.Button17)
        Me.Controls.Add(Me.Button16)
        Me.Controls.Add(Me.Button15)
        Me.Controls.Add(Me.Button14)
        Me.Controls.Add(Me.Button13)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.Button11)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.MaximumSize = New System.Drawing.Size(310, 630)
        Me.MinimumSize = New System.Drawing.Size(310, 630)
        Me.Name = "UserControl1"
        Me.Size = New System.Drawing.Size(308, 628)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.NumericUpDown7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.NumericUpDown8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox7.ResumeLayout(False)
        CType(Me.NumericUpDown9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox8.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
