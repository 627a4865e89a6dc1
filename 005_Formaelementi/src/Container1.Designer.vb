<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Container1
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Container1))
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.ListView2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButton7 = New System.Windows.Forms.RadioButton()
        Me.RadioButton6 = New System.Windows.Forms.RadioButton()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.ImageShema1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageShema2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList3 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageShema3 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageShema4 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageShema5 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.RadioButton8 = New System.Windows.Forms.RadioButton()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ImageList4 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList5 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListFK = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListFP = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListH = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListPK = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListV = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListZ = New System.Windows.Forms.ImageList(Me.components)
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.ImageShema6 = New System.Windows.Forms.ImageList(Me.components)
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Slikegumba2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Slikegumba1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.ImageList6 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label7 = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.GridLines = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(11, 270)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(168, 202)
        Me.ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView1.TabIndex = 0
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Vrsta objekta:"
        Me.ColumnHeader1.Width = 130
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(11, 135)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 100)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(9, 25)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 25)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "ZASUNI"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(242, 25)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(70, 25)
        Me.Button2.TabIndex = 4
        Me.Button2.Text = "VENTILI"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(90, 25)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(146, 25)
        Me.Button3.TabIndex = 5
        Me.Button3.Text = "PE FAZONSKI KOMADI"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(9, 56)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 25)
        Me.Button4.TabIndex = 6
        Me.Button4.Text = "HIDRANTI"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(90, 56)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(222, 25)
        Me.Button5.TabIndex = 7
        Me.Button5.Text = "FAZONSKI KOMADI S PRIRUBNICOM"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(9, 87)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(303, 25)
        Me.Button6.TabIndex = 8
        Me.Button6.Text = "FAZONSKI KOMADI S TYTON KOLCAKOM"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(11, 478)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(61, 17)
        Me.RadioButton1.TabIndex = 9
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "10 bara"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(78, 478)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(61, 17)
        Me.RadioButton2.TabIndex = 10
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "16 bara"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'ListView2
        '
        Me.ListView2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.ListView2.FullRowSelect = True
        Me.ListView2.GridLines = True
        Me.ListView2.Location = New System.Drawing.Point(185, 270)
        Me.ListView2.MultiSelect = False
        Me.ListView2.Name = "ListView2"
        Me.ListView2.Size = New System.Drawing.Size(121, 202)
        Me.ListView2.TabIndex = 11
        Me.ListView2.UseCompatibleStateImageBehavior = False
        Me.ListView2.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Profil objekta:"
        Me.ColumnHeader2.Width = 80
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Alk_1.png")
        Me.ImageList1.Images.SetKeyName(1, "F.png")
        Me.ImageList1.Images.SetKeyName(2, "FF.png")
        Me.ImageList1.Images.SetKeyName(3, "FFK_11.png")
        Me.ImageList1.Images.SetKeyName(4, "FFK_22.png")
        Me.ImageList1.Images.SetKeyName(5, "FFK_30.png")
        Me.ImageList1.Images.SetKeyName(6, "FFK_45.png")
        Me.ImageList1.Images.SetKeyName(7, "FFR.png")
        Me.ImageList1.Images.SetKeyName(8, "N.png")
        Me.ImageList1.Images.SetKeyName(9, "Q.png")
        Me.ImageList1.Images.SetKeyName(10, "T.png")
        Me.ImageList1.Images.SetKeyName(11, "TT.png")
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "elektrospojnica.png")
        Me.ImageList2.Images.SetKeyName(1, "Koljeno_45.png")
        Me.ImageList2.Images.SetKeyName(2, "Koljeno_90.png")
        Me.ImageList2.Images.SetKeyName(3, "Redukcija.png")
        Me.ImageList2.Images.SetKeyName(4, "T-komad.png")
        Me.ImageList2.Images.SetKeyName(5, "Tuljak.png")
        Me.ImageList2.Images.SetKeyName(6, "Tuljak s prirubnicom.png")
        Me.ImageList2.Images.SetKeyName(7, "Slobodna_prirubnica.png")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButton7)
        Me.GroupBox1.Controls.Add(Me.RadioButton6)
        Me.GroupBox1.Controls.Add(Me.RadioButton5)
        Me.GroupBox1.Controls.Add(Me.RadioButton4)
        Me.GroupBox1.Controls.Add(Me.RadioButton3)
        Me.GroupBox1.Location = New System.Drawing.Point(223, 119)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(89, 145)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Ins. tocka:"
        '
        'RadioButton7
        '
        Me.RadioButton7.AutoSize = True
        Me.RadioButton7.Location = New System.Drawing.Point(7, 113)
        Me.RadioButton7.Name = "RadioButton7"
        Me.RadioButton7.Size = New System.Drawing.Size(80, 17)
        Me.RadioButton7.TabIndex = 4
        Me.RadioButton7.TabStop = True
        Me.RadioButton7.Text = "Narandasta"
        Me.RadioButton7.UseVisualStyleBackColor = True
        '
        'RadioButton6
        '
        Me.RadioButton6.AutoSize = True
        Me.RadioButton6.Location = New System.Drawing.Point(7, 89)
        Me.RadioButton6.Name = "RadioButton6"
        Me.RadioButton6.Size = New System.Drawing.Size(52, 17)
        Me.RadioButton6.TabIndex = 3
        Me.RadioButton6.TabStop = True
        Me.RadioButton6.Text = "Plava"
        Me.RadioButton6.UseVisualStyleBackColor = True
        '
        'RadioButton5
        '
        Me.RadioButton5.AutoSize = True
        Me.RadioButton5.Location = New System.Drawing.Point(7, 66)
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Size = New System.Drawing.Size(58, 17)
        Me.RadioButton5.TabIndex = 2
        Me.RadioButton5.TabStop = True
        Me.RadioButton5.Text = "Zelena"
        Me.RadioButton5.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New System.Drawing.Point(7, 43)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(73, 17)
        Me.RadioButton4.TabIndex = 1
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.Text = "Mangenta"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(7, 20)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(59, 17)
        Me.RadioButton3.TabIndex = 0
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "Crvena"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(208, 485)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(98, 36)
        Me.Button9.TabIndex = 16
        Me.Button9.Text = "Ubaci"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'ImageShema1
        '
        Me.ImageShema1.ImageStream = CType(resources.GetObject("ImageShema1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageShema1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageShema1.Images.SetKeyName(0, "alk.BMP")
        Me.ImageShema1.Images.SetKeyName(1, "f.bmp")
        Me.ImageShema1.Images.SetKeyName(2, "ff.BMP")
        Me.ImageShema1.Images.SetKeyName(3, "ffk11.BMP")
        Me.ImageShema1.Images.SetKeyName(4, "ffk11.BMP")
        Me.ImageShema1.Images.SetKeyName(5, "ffk11.BMP")
        Me.ImageShema1.Images.SetKeyName(6, "ffk11.BMP")
        Me.ImageShema1.Images.SetKeyName(7, "ffr.bmp")
        Me.ImageShema1.Images.SetKeyName(8, "n.bmp")
        Me.ImageShema1.Images.SetKeyName(9, "q.bmp")
        Me.ImageShema1.Images.SetKeyName(10, "t.bmp")
        Me.ImageShema1.Images.SetKeyName(11, "tt.bmp")
        '
        'ImageShema2
        '
        Me.ImageShema2.ImageStream = CType(resources.GetObject("ImageShema2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageShema2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageShema2.Images.SetKeyName(0, "alk1.BMP")
        Me.ImageShema2.Images.SetKeyName(1, "f1.bmp")
        Me.ImageShema2.Images.SetKeyName(2, "e1.bmp")
        Me.ImageShema2.Images.SetKeyName(3, "MMA1.bmp")
        Me.ImageShema2.Images.SetKeyName(4, "MMB1.bmp")
        Me.ImageShema2.Images.SetKeyName(5, "MMK11.bmp")
        Me.ImageShema2.Images.SetKeyName(6, "MMK11.bmp")
        Me.ImageShema2.Images.SetKeyName(7, "MMK11.bmp")
        Me.ImageShema2.Images.SetKeyName(8, "MMK11.bmp")
        Me.ImageShema2.Images.SetKeyName(9, "MMR1.bmp")
        Me.ImageShema2.Images.SetKeyName(10, "MMQ.bmp")
        Me.ImageShema2.Images.SetKeyName(11, "U1.bmp")
        Me.ImageShema2.Images.SetKeyName(12, "UEM1.bmp")
        '
        'ImageList3
        '
        Me.ImageList3.ImageStream = CType(resources.GetObject("ImageList3.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList3.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList3.Images.SetKeyName(0, "EV_zasun.png")
        Me.ImageList3.Images.SetKeyName(1, "EVO_zas.png")
        Me.ImageList3.Images.SetKeyName(2, "Okrugli_zasun.png")
        Me.ImageList3.Images.SetKeyName(3, "Ovalni_zasun.png")
        Me.ImageList3.Images.SetKeyName(4, "Plosnati_zasun.png")
        '
        'ImageShema3
        '
        Me.ImageShema3.ImageStream = CType(resources.GetObject("ImageShema3.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageShema3.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageShema3.Images.SetKeyName(0, "ev zasun.bmp")
        Me.ImageShema3.Images.SetKeyName(1, "evo zasun.bmp")
        Me.ImageShema3.Images.SetKeyName(2, "okrugli zasun.bmp")
        Me.ImageShema3.Images.SetKeyName(3, "ovalni zasun.bmp")
        Me.ImageShema3.Images.SetKeyName(4, "Plosnati Zasun.bmp")
        '
        'ImageShema4
        '
        Me.ImageShema4.ImageStream = CType(resources.GetObject("ImageShema4.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageShema4.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageShema4.Images.SetKeyName(0, "Nadzemni hidrant.bmp")
        Me.ImageShema4.Images.SetKeyName(1, "Podzemni hidrant.bmp")
        '
        'ImageShema5
        '
        Me.ImageShema5.ImageStream = CType(resources.GetObject("ImageShema5.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageShema5.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageShema5.Images.SetKeyName(0, "elektrospojnica.bmp")
        Me.ImageShema5.Images.SetKeyName(1, "luk 45.bmp")
        Me.ImageShema5.Images.SetKeyName(2, "luk 90.bmp")
        Me.ImageShema5.Images.SetKeyName(3, "redukcija.bmp")
        Me.ImageShema5.Images.SetKeyName(4, "t komad.bmp")
        Me.ImageShema5.Images.SetKeyName(5, "tuljak.bmp")
        Me.ImageShema5.Images.SetKeyName(6, "tuljak s prirubnicom.bmp")
        Me.ImageShema5.Images.SetKeyName(7, "prirubnica.bmp")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 119)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Model:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(127, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Shema:"
        '
        'PictureBox2
        '
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox2.Location = New System.Drawing.Point(117, 135)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(100, 100)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 19
        Me.PictureBox2.TabStop = False
        '
        'RadioButton8
        '
        Me.RadioButton8.AutoSize = True
        Me.RadioButton8.Location = New System.Drawing.Point(11, 503)
        Me.RadioButton8.Name = "RadioButton8"
        Me.RadioButton8.Size = New System.Drawing.Size(14, 13)
        Me.RadioButton8.TabIndex = 20
        Me.RadioButton8.TabStop = True
        Me.RadioButton8.UseVisualStyleBackColor = True
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(33, 501)
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(51, 20)
        Me.NumericUpDown1.TabIndex = 21
        Me.NumericUpDown1.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(90, 503)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 13)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "bara"
        '
        'ImageList4
        '
        Me.ImageList4.ImageStream = CType(resources.GetObject("ImageList4.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList4.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList4.Images.SetKeyName(0, "Alk_2.png")
        Me.ImageList4.Images.SetKeyName(1, "Cijev.png")
        Me.ImageList4.Images.SetKeyName(2, "e.png")
        Me.ImageList4.Images.SetKeyName(3, "MMA.png")
        Me.ImageList4.Images.SetKeyName(4, "MMB.png")
        Me.ImageList4.Images.SetKeyName(5, "MMK_11.png")
        Me.ImageList4.Images.SetKeyName(6, "MMK_22.png")
        Me.ImageList4.Images.SetKeyName(7, "MMK_30.png")
        Me.ImageList4.Images.SetKeyName(8, "MMK_45.png")
        Me.ImageList4.Images.SetKeyName(9, "MMQ.png")
        Me.ImageList4.Images.SetKeyName(10, "MMR.png")
        Me.ImageList4.Images.SetKeyName(11, "u.png")
        Me.ImageList4.Images.SetKeyName(12, "UEM.png")
        '
        'ImageList5
        '
        Me.ImageList5.ImageStream = CType(resources.GetObject("ImageList5.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList5.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList5.Images.SetKeyName(0, "Leptirasti_zatvarac.png")
        Me.ImageList5.Images.SetKeyName(1, "Nepovratni_ventil.png")
        Me.ImageList5.Images.SetKeyName(2, "Povratni_ventil.png")
        Me.ImageList5.Images.SetKeyName(3, "Alk_1.png")
        Me.ImageList5.Images.SetKeyName(4, "Alk_2.png")
        '
        'ImageListFK
        '
        Me.ImageListFK.ImageStream = CType(resources.GetObject("ImageListFK.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListFK.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListFK.Images.SetKeyName(0, "fk1.png")
        Me.ImageListFK.Images.SetKeyName(1, "fk2.png")
        Me.ImageListFK.Images.SetKeyName(2, "fk3.png")
        Me.ImageListFK.Images.SetKeyName(3, "fk4.png")
        Me.ImageListFK.Images.SetKeyName(4, "fk5.png")
        Me.ImageListFK.Images.SetKeyName(5, "fk6.png")
        Me.ImageListFK.Images.SetKeyName(6, "fk7.png")
        Me.ImageListFK.Images.SetKeyName(7, "fk8.png")
        Me.ImageListFK.Images.SetKeyName(8, "fk9.png")
        Me.ImageListFK.Images.SetKeyName(9, "fk10.png")
        Me.ImageListFK.Images.SetKeyName(10, "fk11.png")
        Me.ImageListFK.Images.SetKeyName(11, "fk12.png")
        Me.ImageListFK.Images.SetKeyName(12, "fk13.png")
        '
        'ImageListFP
        '
        Me.ImageListFP.ImageStream = CType(resources.GetObject("ImageListFP.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListFP.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListFP.Images.SetKeyName(0, "fp1.png")
        Me.ImageListFP.Images.SetKeyName(1, "fp2.png")
        Me.ImageListFP.Images.SetKeyName(2, "fp3.png")
        Me.ImageListFP.Images.SetKeyName(3, "fp4.png")
        Me.ImageListFP.Images.SetKeyName(4, "fp5.png")
        Me.ImageListFP.Images.SetKeyName(5, "fp6.png")
        Me.ImageListFP.Images.SetKeyName(6, "fp7.png")
        Me.ImageListFP.Images.SetKeyName(7, "fp8.png")
        Me.ImageListFP.Images.SetKeyName(8, "fp9.png")
        Me.ImageListFP.Images.SetKeyName(9, "fp10.png")
        Me.ImageListFP.Images.SetKeyName(10, "fp11.png")
        Me.ImageListFP.Images.SetKeyName(11, "fp12.png")
        '
        'ImageListH
        '
        Me.ImageListH.ImageStream = CType(resources.GetObject("ImageListH.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListH.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListH.Images.SetKeyName(0, "h1.png")
        Me.ImageListH.Images.SetKeyName(1, "h2.png")
        '
        'ImageListPK
        '
        Me.ImageListPK.ImageStream = CType(resources.GetObject("ImageListPK.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListPK.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListPK.Images.SetKeyName(0, "pk1.png")
        Me.ImageListPK.Images.SetKeyName(1, "pk2.png")
        Me.ImageListPK.Images.SetKeyName(2, "pk3.png")
        Me.ImageListPK.Images.SetKeyName(3, "pk4.png")
        Me.ImageListPK.Images.SetKeyName(4, "pk5.png")
        Me.ImageListPK.Images.SetKeyName(5, "pk6.png")
        Me.ImageListPK.Images.SetKeyName(6, "pk7.png")
        Me.ImageListPK.Images.SetKeyName(7, "pk8.png")
        '
        'ImageListV
        '
        Me.ImageListV.ImageStream = CType(resources.GetObject("ImageListV.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListV.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListV.Images.SetKeyName(0, "v1.png")
        Me.ImageListV.Images.SetKeyName(1, "v2.png")
        Me.ImageListV.Images.SetKeyName(2, "v3.png")
        '
        'ImageListZ
        '
        Me.ImageListZ.ImageStream = CType(resources.GetObject("ImageListZ.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListZ.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListZ.Images.SetKeyName(0, "z1.png")
        Me.ImageListZ.Images.SetKeyName(1, "z2.png")
        Me.ImageListZ.Images.SetKeyName(2, "z3.png")
        Me.ImageListZ.Images.SetKeyName(3, "z4.png")
        Me.ImageListZ.Images.SetKeyName(4, "z5.png")
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Location = New System.Drawing.Point(108, 244)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(61, 20)
        Me.NumericUpDown2.TabIndex = 23
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 246)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "Rotacija objekta"
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(177, 241)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(31, 22)
        Me.Button7.TabIndex = 25
        Me.Button7.Text = "-/"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'ImageShema6
        '
        Me.ImageShema6.ImageStream = CType(resources.GetObject("ImageShema6.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageShema6.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageShema6.Images.SetKeyName(0, "lept_zat.bmp")
        Me.ImageShema6.Images.SetKeyName(1, "nep_vent.bmp")
        Me.ImageShema6.Images.SetKeyName(2, "pov_vent.bmp")
        '
        'Button8
        '
        Me.Button8.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button8.ImageIndex = 0
        Me.Button8.ImageList = Me.Slikegumba2
        Me.Button8.Location = New System.Drawing.Point(319, 56)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(25, 25)
        Me.Button8.TabIndex = 26
        Me.Button8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Slikegumba2
        '
        Me.Slikegumba2.ImageStream = CType(resources.GetObject("Slikegumba2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Slikegumba2.TransparentColor = System.Drawing.Color.Transparent
        Me.Slikegumba2.Images.SetKeyName(0, "tekst1.BMP")
        Me.Slikegumba2.Images.SetKeyName(1, "tekst2.BMP")
        Me.Slikegumba2.Images.SetKeyName(2, "tekst3.BMP")
        Me.Slikegumba2.Images.SetKeyName(3, "tekst4.BMP")
        '
        'Button10
        '
        Me.Button10.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button10.ImageIndex = 1
        Me.Button10.ImageList = Me.Slikegumba2
        Me.Button10.Location = New System.Drawing.Point(319, 87)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(25, 25)
        Me.Button10.TabIndex = 27
        Me.Button10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button10.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button11.ImageIndex = 2
        Me.Button11.ImageList = Me.Slikegumba2
        Me.Button11.Location = New System.Drawing.Point(319, 120)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(25, 25)
        Me.Button11.TabIndex = 28
        Me.Button11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button11.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button12.ImageIndex = 3
        Me.Button12.ImageList = Me.Slikegumba2
        Me.Button12.Location = New System.Drawing.Point(319, 154)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(25, 25)
        Me.Button12.TabIndex = 29
        Me.Button12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button12.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button13
        '
        Me.Button13.ImageIndex = 0
        Me.Button13.ImageList = Me.Slikegumba1
        Me.Button13.Location = New System.Drawing.Point(319, 25)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(25, 25)
        Me.Button13.TabIndex = 30
        Me.Button13.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button13.UseVisualStyleBackColor = True
        '
        'Slikegumba1
        '
        Me.Slikegumba1.ImageStream = CType(resources.GetObject("Slikegumba1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Slikegumba1.TransparentColor = System.Drawing.Color.Transparent
        Me.Slikegumba1.Images.SetKeyName(0, "postavke1.bmp")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(90, 536)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(162, 13)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "© Copyright 2015, Example Works"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(114, 560)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(113, 13)
        Me.Label6.TabIndex = 32
        Me.Label6.Text = "www.exampleworks.example"
        '
        'Button14
        '
        Me.Button14.ImageIndex = 0
        Me.Button14.ImageList = Me.ImageList6
        Me.Button14.Location = New System.Drawing.Point(318, 239)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(25, 25)
        Me.Button14.TabIndex = 33
        Me.Button14.UseVisualStyleBackColor = True
        '
        'ImageList6
        '
        Me.ImageList6.ImageStream = CType(resources.GetObject("ImageList6.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList6.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList6.Images.SetKeyName(0, "ikona.ico")
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(11, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 13)
        Me.Label7.TabIndex = 34
        Me.Label7.Text = "Alat:"
        '
        'Container1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Button14)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Button13)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.Button11)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.NumericUpDown2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.RadioButton8)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ListView2)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ListView1)
        Me.Name = "Container1"
        Me.Size = New System.Drawing.Size(353, 613)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
