Partial Class Formexport
    Inherits System.Windows.Forms.Form

    'WICHTIG: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pan_GAEB = New System.Windows.Forms.Panel()
        Me.X114 = New System.Windows.Forms.CheckBox()
        Me.X113 = New System.Windows.Forms.CheckBox()
        Me.X112 = New System.Windows.Forms.CheckBox()
        Me.L114 = New System.Windows.Forms.CheckBox()
        Me.L113 = New System.Windows.Forms.CheckBox()
        Me.T101 = New System.Windows.Forms.NumericUpDown()
        Me.T100 = New System.Windows.Forms.NumericUpDown()
        Me.L112 = New System.Windows.Forms.CheckBox()
        Me.L107 = New System.Windows.Forms.CheckBox()
        Me.L101 = New System.Windows.Forms.Label()
        Me.L118 = New System.Windows.Forms.CheckBox()
        Me.L115 = New System.Windows.Forms.CheckBox()
        Me.L117 = New System.Windows.Forms.CheckBox()
        Me.L116 = New System.Windows.Forms.CheckBox()
        Me.L111 = New System.Windows.Forms.CheckBox()
        Me.L110 = New System.Windows.Forms.CheckBox()
        Me.L109 = New System.Windows.Forms.CheckBox()
        Me.L108 = New System.Windows.Forms.CheckBox()
        Me.L106 = New System.Windows.Forms.CheckBox()
        Me.L105 = New System.Windows.Forms.CheckBox()
        Me.L104 = New System.Windows.Forms.CheckBox()
        Me.L103 = New System.Windows.Forms.CheckBox()
        Me.L102 = New System.Windows.Forms.CheckBox()
        Me.L100 = New System.Windows.Forms.Label()
        Me.ErrorFrame = New System.Windows.Forms.Panel()
        Me.tab_DA11 = New System.Windows.Forms.Button()
        Me.tab_DA11s = New System.Windows.Forms.Button()
        Me.tab_DA12 = New System.Windows.Forms.Button()
        Me.tab_X31 = New System.Windows.Forms.Button()
        Me.tab_Excel = New System.Windows.Forms.Button()
        Me.tab_00 = New System.Windows.Forms.Button()
        Me.Aktiv = New System.Windows.Forms.Panel()
        Me.B_Save = New System.Windows.Forms.Button()
        Me.B_Cancel = New System.Windows.Forms.Button()
        Me.pan_EXCEL = New System.Windows.Forms.Panel()
        Me.VorlagenHG = New System.Windows.Forms.Panel()
        Me.Vorlagen = New System.Windows.Forms.ListBox()
        Me.L301 = New System.Windows.Forms.Label()
        Me.L300 = New System.Windows.Forms.Label()
        Me.VorlagenPfad = New System.Windows.Forms.Label()
        Me.L302 = New System.Windows.Forms.PictureBox()
        Me.Blender = New System.Windows.Forms.Panel()
        Me.Info = New System.Windows.Forms.Label()
        Me.D_Save = New System.Windows.Forms.Button()
        Me.BlenderButton = New System.Windows.Forms.Panel()
        Me.I_AssemblyVersion = New System.Windows.Forms.Label()
        Me.tab_ONLV = New System.Windows.Forms.Button()
        Me.pan_ONORM = New System.Windows.Forms.Panel()
        Me.L200 = New System.Windows.Forms.Label()
        Me.Info1 = New System.Windows.Forms.Label()
        Me.Info2 = New System.Windows.Forms.Label()
        Me.Info3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PanelInfo = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.B_ErrorList = New System.Windows.Forms.Button()
        Me.T113 = New syrora.PelneLio.TextBoxOwn()
        Me.T110 = New syrora.PelneLio.TextBoxOwn()
        Me.T109 = New syrora.PelneLio.TextBoxOwn()
        Me.T108 = New syrora.PelneLio.TextBoxOwn()
        Me.T107 = New syrora.PelneLio.TextBoxOwn()
        Me.T106 = New syrora.PelneLio.TextBoxOwn()
        Me.T105 = New syrora.PelneLio.TextBoxOwn()
        Me.T104 = New syrora.PelneLio.TextBoxOwn()
        Me.T103 = New syrora.PelneLio.TextBoxOwn()
        Me.T102 = New syrora.PelneLio.TextBoxOwn()
        Me.pan_GAEB.SuspendLayout()
        CType(Me.T101, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.T100, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pan_EXCEL.SuspendLayout()
        Me.VorlagenHG.SuspendLayout()
        CType(Me.L302, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Blender.SuspendLayout()
        Me.pan_ONORM.SuspendLayout()
        Me.PanelInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'pan_GAEB
        '
        Me.pan_GAEB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pan_GAEB.Controls.Add(Me.X114)
        Me.pan_GAEB.Controls.Add(Me.X113)
        Me.pan_GAEB.Controls.Add(Me.X112)
        Me.pan_GAEB.Controls.Add(Me.T113)
        Me.pan_GAEB.Controls.Add(Me.L114)
        Me.pan_GAEB.Controls.Add(Me.L113)
        Me.pan_GAEB.Controls.Add(Me.T110)
        Me.pan_GAEB.Controls.Add(Me.T109)
        Me.pan_GAEB.Controls.Add(Me.T108)
        Me.pan_GAEB.Controls.Add(Me.T107)
        Me.pan_GAEB.Controls.Add(Me.T106)
        Me.pan_GAEB.Controls.Add(Me.T105)
        Me.pan_GAEB.Controls.Add(Me.T104)
        Me.pan_GAEB.Controls.Add(Me.T103)
        Me.pan_GAEB.Controls.Add(Me.T102)
        Me.pan_GAEB.Controls.Add(Me.T101)
        Me.pan_GAEB.Controls.Add(Me.T100)
        Me.pan_GAEB.Controls.Add(Me.L112)
        Me.pan_GAEB.Controls.Add(Me.L107)
        Me.pan_GAEB.Controls.Add(Me.L101)
        Me.pan_GAEB.Controls.Add(Me.L118)
        Me.pan_GAEB.Controls.Add(Me.L115)
        Me.pan_GAEB.Controls.Add(Me.L117)
        Me.pan_GAEB.Controls.Add(Me.L116)
        Me.pan_GAEB.Controls.Add(Me.L111)
        Me.pan_GAEB.Controls.Add(Me.L110)
        Me.pan_GAEB.Controls.Add(Me.L109)
        Me.pan_GAEB.Controls.Add(Me.L108)
        Me.pan_GAEB.Controls.Add(Me.L106)
        Me.pan_GAEB.Controls.Add(Me.L105)
        Me.pan_GAEB.Controls.Add(Me.L104)
        Me.pan_GAEB.Controls.Add(Me.L103)
        Me.pan_GAEB.Controls.Add(Me.L102)
        Me.pan_GAEB.Controls.Add(Me.L100)
        Me.pan_GAEB.Controls.Add(Me.ErrorFrame)
        Me.pan_GAEB.Location = New System.Drawing.Point(45, 53)
        Me.pan_GAEB.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.pan_GAEB.Name = "pan_GAEB"
        Me.pan_GAEB.Size = New System.Drawing.Size(340, 445)
        Me.pan_GAEB.TabIndex = 53
        Me.pan_GAEB.Visible = False
        '
        'X114
        '
        Me.X114.AutoSize = True
        Me.X114.BackColor = System.Drawing.Color.MistyRose
        Me.X114.Enabled = False
        Me.X114.ForeColor = System.Drawing.Color.Black
        Me.X114.Location = New System.Drawing.Point(148, 338)
        Me.X114.Name = "X114"
        Me.X114.Size = New System.Drawing.Size(180, 17)
        Me.X114.TabIndex = 135
        Me.X114.Tag = "LabelsQuantity"
        Me.X114.Text = "Positionstext in Mengenzeile 114"
        Me.X114.UseVisualStyleBackColor = False
        Me.X114.Visible = False
        '
        'X113
        '
        Me.X113.AutoSize = True
        Me.X113.BackColor = System.Drawing.Color.MistyRose
        Me.X113.Enabled = False
        Me.X113.ForeColor = System.Drawing.Color.Black
        Me.X113.Location = New System.Drawing.Point(148, 315)
        Me.X113.Name = "X113"
        Me.X113.Size = New System.Drawing.Size(106, 17)
        Me.X113.TabIndex = 134
        Me.X113.Tag = "Labels"
        Me.X113.Text = "Positionstext 113"
        Me.X113.UseVisualStyleBackColor = False
        Me.X113.Visible = False
        '
        'X112
        '
        Me.X112.AutoSize = True
        Me.X112.BackColor = System.Drawing.Color.MistyRose
        Me.X112.Enabled = False
        Me.X112.ForeColor = System.Drawing.Color.Black
        Me.X112.Location = New System.Drawing.Point(149, 292)
        Me.X112.Name = "X112"
        Me.X112.Size = New System.Drawing.Size(182, 17)
        Me.X112.TabIndex = 133
        Me.X112.Tag = "ExportLabel"
        Me.X112.Text = "Positionsmengen exportieren 112"
        Me.X112.UseVisualStyleBackColor = False
        Me.X112.Visible = False
        '
        'L114
        '
        Me.L114.AutoSize = True
        Me.L114.ForeColor = System.Drawing.Color.Blue
        Me.L114.Location = New System.Drawing.Point(32, 336)
        Me.L114.Name = "L114"
        Me.L114.Size = New System.Drawing.Size(180, 17)
        Me.L114.TabIndex = 127
        Me.L114.Tag = "LabelsQuantity"
        Me.L114.Text = "Positionstext in Mengenzeile 114"
        Me.L114.UseVisualStyleBackColor = True
        '
        'L113
        '
        Me.L113.AutoSize = True
        Me.L113.ForeColor = System.Drawing.Color.Blue
        Me.L113.Location = New System.Drawing.Point(32, 313)
        Me.L113.Name = "L113"
        Me.L113.Size = New System.Drawing.Size(106, 17)
        Me.L113.TabIndex = 125
        Me.L113.Tag = "Labels"
        Me.L113.Text = "Positionstext 113"
        Me.L113.UseVisualStyleBackColor = True
        '
        'T101
        '
        Me.T101.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T101.ForeColor = System.Drawing.Color.Black
        Me.T101.Location = New System.Drawing.Point(208, 33)
        Me.T101.Margin = New System.Windows.Forms.Padding(0)
        Me.T101.Name = "T101"
        Me.T101.Size = New System.Drawing.Size(58, 20)
        Me.T101.TabIndex = 104
        Me.T101.Tag = "SheetStep"
        Me.T101.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'T100
        '
        Me.T100.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T100.ForeColor = System.Drawing.Color.Black
        Me.T100.Location = New System.Drawing.Point(208, 7)
        Me.T100.Margin = New System.Windows.Forms.Padding(0)
        Me.T100.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.T100.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.T100.Name = "T100"
        Me.T100.Size = New System.Drawing.Size(58, 20)
        Me.T100.TabIndex = 102
        Me.T100.Tag = "SheetNumber"
        Me.T100.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'L112
        '
        Me.L112.AutoSize = True
        Me.L112.ForeColor = System.Drawing.Color.Blue
        Me.L112.Location = New System.Drawing.Point(33, 290)
        Me.L112.Name = "L112"
        Me.L112.Size = New System.Drawing.Size(182, 17)
        Me.L112.TabIndex = 124
        Me.L112.Tag = "ExportLabel"
        Me.L112.Text = "Positionsmengen exportieren 112"
        Me.L112.UseVisualStyleBackColor = True
        '
        'L107
        '
        Me.L107.AutoSize = True
        Me.L107.ForeColor = System.Drawing.Color.Black
        Me.L107.Location = New System.Drawing.Point(34, 171)
        Me.L107.Name = "L107"
        Me.L107.Size = New System.Drawing.Size(112, 17)
        Me.L107.TabIndex = 115
        Me.L107.Tag = "Description"
        Me.L107.Text = "Beschreibung 107"
        Me.L107.UseVisualStyleBackColor = True
        '
        'L101
        '
        Me.L101.AutoSize = True
        Me.L101.ForeColor = System.Drawing.Color.Black
        Me.L101.Location = New System.Drawing.Point(30, 35)
        Me.L101.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.L101.Name = "L101"
        Me.L101.Size = New System.Drawing.Size(85, 13)
        Me.L101.TabIndex = 103
        Me.L101.Text = "Schrittweise 101"
        '
        'L118
        '
        Me.L118.AutoSize = True
        Me.L118.ForeColor = System.Drawing.Color.Black
        Me.L118.Location = New System.Drawing.Point(23, 420)
        Me.L118.Name = "L118"
        Me.L118.Size = New System.Drawing.Size(195, 17)
        Me.L118.TabIndex = 131
        Me.L118.Tag = "FillTitle"
        Me.L118.Text = "Fehlende Titel mit 'xxx' auffüllen 118"
        Me.L118.UseVisualStyleBackColor = True
        '
        'L115
        '
        Me.L115.AutoSize = True
        Me.L115.ForeColor = System.Drawing.Color.Black
        Me.L115.Location = New System.Drawing.Point(23, 351)
        Me.L115.Name = "L115"
        Me.L115.Size = New System.Drawing.Size(103, 17)
        Me.L115.TabIndex = 128
        Me.L115.Tag = "ZeroQuantity"
        Me.L115.Text = "Nullmengen 115"
        Me.L115.UseVisualStyleBackColor = True
        '
        'L117
        '
        Me.L117.AutoSize = True
        Me.L117.ForeColor = System.Drawing.Color.Black
        Me.L117.Location = New System.Drawing.Point(23, 397)
        Me.L117.Name = "L117"
        Me.L117.Size = New System.Drawing.Size(158, 17)
        Me.L117.TabIndex = 130
        Me.L117.Tag = " SeperatorX"
        Me.L117.Text = "Dezimaltrennzeichen '?' 117"
        Me.L117.UseVisualStyleBackColor = True
        '
        'L116
        '
        Me.L116.AutoSize = True
        Me.L116.ForeColor = System.Drawing.Color.Black
        Me.L116.Location = New System.Drawing.Point(23, 374)
        Me.L116.Name = "L116"
        Me.L116.Size = New System.Drawing.Size(155, 17)
        Me.L116.TabIndex = 129
        Me.L116.Tag = "Seperator"
        Me.L116.Text = "Dezimaltrennzeichen '.' 116"
        Me.L116.UseVisualStyleBackColor = True
        '
        'L111
        '
        Me.L111.AutoSize = True
        Me.L111.ForeColor = System.Drawing.Color.Black
        Me.L111.Location = New System.Drawing.Point(33, 269)
        Me.L111.Name = "L111"
        Me.L111.Size = New System.Drawing.Size(157, 17)
        Me.L111.TabIndex = 123
        Me.L111.Tag = "CommentsQuantity"
        Me.L111.Text = "Notizen in Mengenzeile 111"
        Me.L111.UseVisualStyleBackColor = True
        '
        'L110
        '
        Me.L110.AutoSize = True
        Me.L110.ForeColor = System.Drawing.Color.Black
        Me.L110.Location = New System.Drawing.Point(33, 246)
        Me.L110.Name = "L110"
        Me.L110.Size = New System.Drawing.Size(83, 17)
        Me.L110.TabIndex = 121
        Me.L110.Tag = "Comments"
        Me.L110.Text = "Notizen 110"
        Me.L110.UseVisualStyleBackColor = True
        '
        'L109
        '
        Me.L109.AutoSize = True
        Me.L109.ForeColor = System.Drawing.Color.Black
        Me.L109.Location = New System.Drawing.Point(33, 223)
        Me.L109.Name = "L109"
        Me.L109.Size = New System.Drawing.Size(78, 17)
        Me.L109.TabIndex = 119
        Me.L109.Tag = "Expression"
        Me.L109.Text = "Formel 109"
        Me.L109.UseVisualStyleBackColor = True
        '
        'L108
        '
        Me.L108.AutoSize = True
        Me.L108.ForeColor = System.Drawing.Color.Black
        Me.L108.Location = New System.Drawing.Point(33, 200)
        Me.L108.Name = "L108"
        Me.L108.Size = New System.Drawing.Size(92, 17)
        Me.L108.TabIndex = 117
        Me.L108.Tag = "Category"
        Me.L108.Text = "Kategorie 108"
        Me.L108.UseVisualStyleBackColor = True
        '
        'L106
        '
        Me.L106.AutoSize = True
        Me.L106.ForeColor = System.Drawing.Color.Black
        Me.L106.Location = New System.Drawing.Point(34, 148)
        Me.L106.Name = "L106"
        Me.L106.Size = New System.Drawing.Size(96, 17)
        Me.L106.TabIndex = 113
        Me.L106.Tag = "Sheet"
        Me.L106.Text = "Dokument 106"
        Me.L106.UseVisualStyleBackColor = True
        '
        'L105
        '
        Me.L105.AutoSize = True
        Me.L105.ForeColor = System.Drawing.Color.Black
        Me.L105.Location = New System.Drawing.Point(34, 125)
        Me.L105.Name = "L105"
        Me.L105.Size = New System.Drawing.Size(98, 17)
        Me.L105.TabIndex = 111
        Me.L105.Tag = "Drawing"
        Me.L105.Text = "Zeichnung 105"
        Me.L105.UseVisualStyleBackColor = True
        '
        'L104
        '
        Me.L104.AutoSize = True
        Me.L104.ForeColor = System.Drawing.Color.Black
        Me.L104.Location = New System.Drawing.Point(34, 102)
        Me.L104.Name = "L104"
        Me.L104.Size = New System.Drawing.Size(91, 17)
        Me.L104.TabIndex = 109
        Me.L104.Tag = "NameBOQ"
        Me.L104.Text = "Name LV 104"
        Me.L104.UseVisualStyleBackColor = True
        '
        'L103
        '
        Me.L103.AutoSize = True
        Me.L103.ForeColor = System.Drawing.Color.Black
        Me.L103.Location = New System.Drawing.Point(34, 79)
        Me.L103.Name = "L103"
        Me.L103.Size = New System.Drawing.Size(111, 17)
        Me.L103.TabIndex = 107
        Me.L103.Tag = "NameProject"
        Me.L103.Text = "Name Projekt 103"
        Me.L103.UseVisualStyleBackColor = True
        '
        'L102
        '
        Me.L102.AutoSize = True
        Me.L102.ForeColor = System.Drawing.Color.Black
        Me.L102.Location = New System.Drawing.Point(34, 56)
        Me.L102.Name = "L102"
        Me.L102.Size = New System.Drawing.Size(142, 17)
        Me.L102.TabIndex = 105
        Me.L102.Tag = "OnlyTotals"
        Me.L102.Text = "Nur Gesamtsummen 102"
        Me.L102.UseVisualStyleBackColor = True
        '
        'L100
        '
        Me.L100.AutoSize = True
        Me.L100.ForeColor = System.Drawing.Color.Black
        Me.L100.Location = New System.Drawing.Point(31, 9)
        Me.L100.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.L100.Name = "L100"
        Me.L100.Size = New System.Drawing.Size(37, 13)
        Me.L100.TabIndex = 101
        Me.L100.Text = "Blattnr"
        '
        'ErrorFrame
        '
        Me.ErrorFrame.BackColor = System.Drawing.Color.MistyRose
        Me.ErrorFrame.Location = New System.Drawing.Point(270, 225)
        Me.ErrorFrame.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ErrorFrame.Name = "ErrorFrame"
        Me.ErrorFrame.Size = New System.Drawing.Size(48, 33)
        Me.ErrorFrame.TabIndex = 132
        Me.ErrorFrame.Visible = False
        '
        'tab_DA11
        '
        Me.tab_DA11.AutoSize = True
        Me.tab_DA11.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tab_DA11.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tab_DA11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tab_DA11.ForeColor = System.Drawing.Color.Black
        Me.tab_DA11.Location = New System.Drawing.Point(45, 22)
        Me.tab_DA11.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_DA11.Name = "tab_DA11"
        Me.tab_DA11.Size = New System.Drawing.Size(46, 25)
        Me.tab_DA11.TabIndex = 1
        Me.tab_DA11.TabStop = False
        Me.tab_DA11.Text = "DA11"
        Me.tab_DA11.UseVisualStyleBackColor = True
        '
        'tab_DA11s
        '
        Me.tab_DA11s.AutoSize = True
        Me.tab_DA11s.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tab_DA11s.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tab_DA11s.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tab_DA11s.ForeColor = System.Drawing.Color.Black
        Me.tab_DA11s.Location = New System.Drawing.Point(95, 22)
        Me.tab_DA11s.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_DA11s.Name = "tab_DA11s"
        Me.tab_DA11s.Size = New System.Drawing.Size(51, 25)
        Me.tab_DA11s.TabIndex = 2
        Me.tab_DA11s.TabStop = False
        Me.tab_DA11s.Text = "DA11s"
        Me.tab_DA11s.UseVisualStyleBackColor = True
        '
        'tab_DA12
        '
        Me.tab_DA12.AutoSize = True
        Me.tab_DA12.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tab_DA12.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tab_DA12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tab_DA12.ForeColor = System.Drawing.Color.Black
        Me.tab_DA12.Location = New System.Drawing.Point(145, 22)
        Me.tab_DA12.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_DA12.Name = "tab_DA12"
        Me.tab_DA12.Size = New System.Drawing.Size(46, 25)
        Me.tab_DA12.TabIndex = 3
        Me.tab_DA12.TabStop = False
        Me.tab_DA12.Text = "DA12"
        Me.tab_DA12.UseVisualStyleBackColor = True
        '
        'tab_X31
        '
        Me.tab_X31.AutoSize = True
        Me.tab_X31.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tab_X31.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tab_X31.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tab_X31.ForeColor = System.Drawing.Color.Black
        Me.tab_X31.Location = New System.Drawing.Point(195, 22)
        Me.tab_X31.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_X31.Name = "tab_X31"
        Me.tab_X31.Size = New System.Drawing.Size(38, 25)
        Me.tab_X31.TabIndex = 4
        Me.tab_X31.TabStop = False
        Me.tab_X31.Text = "X31"
        Me.tab_X31.UseVisualStyleBackColor = True
        '
        'tab_Excel
        '
        Me.tab_Excel.AutoSize = True
        Me.tab_Excel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tab_Excel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tab_Excel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tab_Excel.ForeColor = System.Drawing.Color.Black
        Me.tab_Excel.Location = New System.Drawing.Point(675, 22)
        Me.tab_Excel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_Excel.Name = "tab_Excel"
        Me.tab_Excel.Size = New System.Drawing.Size(64, 25)
        Me.tab_Excel.TabIndex = 6
        Me.tab_Excel.TabStop = False
        Me.tab_Excel.Text = "MS-Excel"
        Me.tab_Excel.UseVisualStyleBackColor = True
        '
        'tab_00
        '
        Me.tab_00.AutoSize = True
        Me.tab_00.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tab_00.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tab_00.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tab_00.ForeColor = System.Drawing.Color.Black
        Me.tab_00.Location = New System.Drawing.Point(7, 22)
        Me.tab_00.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_00.Name = "tab_00"
        Me.tab_00.Size = New System.Drawing.Size(34, 25)
        Me.tab_00.TabIndex = 0
        Me.tab_00.TabStop = False
        Me.tab_00.Text = " 00"
        Me.tab_00.UseVisualStyleBackColor = True
        '
        'Aktiv
        '
        Me.Aktiv.Location = New System.Drawing.Point(26, 8)
        Me.Aktiv.Name = "Aktiv"
        Me.Aktiv.Size = New System.Drawing.Size(197, 8)
        Me.Aktiv.TabIndex = 60
        '
        'B_Save
        '
        Me.B_Save.AutoSize = True
        Me.B_Save.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.B_Save.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_Save.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_Save.ForeColor = System.Drawing.Color.Black
        Me.B_Save.Location = New System.Drawing.Point(360, 545)
        Me.B_Save.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.B_Save.Name = "B_Save"
        Me.B_Save.Size = New System.Drawing.Size(67, 25)
        Me.B_Save.TabIndex = 51
        Me.B_Save.TabStop = False
        Me.B_Save.Text = "Speichern"
        Me.B_Save.UseVisualStyleBackColor = True
        '
        'B_Cancel
        '
        Me.B_Cancel.AutoSize = True
        Me.B_Cancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.B_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_Cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_Cancel.ForeColor = System.Drawing.Color.Black
        Me.B_Cancel.Location = New System.Drawing.Point(477, 544)
        Me.B_Cancel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.B_Cancel.Name = "B_Cancel"
        Me.B_Cancel.Size = New System.Drawing.Size(71, 25)
        Me.B_Cancel.TabIndex = 53
        Me.B_Cancel.TabStop = False
        Me.B_Cancel.Text = "Abbrechen"
        Me.B_Cancel.UseVisualStyleBackColor = True
        '
        'pan_EXCEL
        '
        Me.pan_EXCEL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pan_EXCEL.Controls.Add(Me.VorlagenHG)
        Me.pan_EXCEL.Controls.Add(Me.L301)
        Me.pan_EXCEL.Controls.Add(Me.L300)
        Me.pan_EXCEL.Controls.Add(Me.VorlagenPfad)
        Me.pan_EXCEL.Controls.Add(Me.L302)
        Me.pan_EXCEL.Location = New System.Drawing.Point(675, 53)
        Me.pan_EXCEL.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.pan_EXCEL.Name = "pan_EXCEL"
        Me.pan_EXCEL.Size = New System.Drawing.Size(251, 445)
        Me.pan_EXCEL.TabIndex = 63
        Me.pan_EXCEL.Visible = False
        '
        'VorlagenHG
        '
        Me.VorlagenHG.BackColor = System.Drawing.Color.Silver
        Me.VorlagenHG.Controls.Add(Me.Vorlagen)
        Me.VorlagenHG.Location = New System.Drawing.Point(18, 145)
        Me.VorlagenHG.Name = "VorlagenHG"
        Me.VorlagenHG.Size = New System.Drawing.Size(178, 162)
        Me.VorlagenHG.TabIndex = 23
        Me.VorlagenHG.Visible = False
        '
        'Vorlagen
        '
        Me.Vorlagen.BackColor = System.Drawing.Color.White
        Me.Vorlagen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Vorlagen.ForeColor = System.Drawing.Color.Black
        Me.Vorlagen.FormattingEnabled = True
        Me.Vorlagen.IntegralHeight = False
        Me.Vorlagen.Location = New System.Drawing.Point(1, 1)
        Me.Vorlagen.Name = "Vorlagen"
        Me.Vorlagen.Size = New System.Drawing.Size(144, 95)
        Me.Vorlagen.Sorted = True
        Me.Vorlagen.TabIndex = 21
        '
        'L301
        '
        Me.L301.Cursor = System.Windows.Forms.Cursors.Hand
        Me.L301.ForeColor = System.Drawing.Color.Black
        Me.L301.Location = New System.Drawing.Point(16, 81)
        Me.L301.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.L301.Name = "L301"
        Me.L301.Size = New System.Drawing.Size(154, 21)
        Me.L301.TabIndex = 203
        Me.L301.Text = "Hinweis"
        '
        'L300
        '
        Me.L300.Cursor = System.Windows.Forms.Cursors.Default
        Me.L300.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L300.ForeColor = System.Drawing.Color.Black
        Me.L300.Location = New System.Drawing.Point(16, 13)
        Me.L300.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.L300.Name = "L300"
        Me.L300.Size = New System.Drawing.Size(154, 21)
        Me.L300.TabIndex = 202
        Me.L300.Text = "syrora ListenGenerator"
        '
        'VorlagenPfad
        '
        Me.VorlagenPfad.AutoSize = True
        Me.VorlagenPfad.ForeColor = System.Drawing.Color.Silver
        Me.VorlagenPfad.Location = New System.Drawing.Point(15, 420)
        Me.VorlagenPfad.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.VorlagenPfad.Name = "VorlagenPfad"
        Me.VorlagenPfad.Size = New System.Drawing.Size(71, 13)
        Me.VorlagenPfad.TabIndex = 70
        Me.VorlagenPfad.Text = "VorlagenPfad"
        Me.VorlagenPfad.Visible = False
        '
        'L302
        '
        Me.L302.Image = My.Resources.Resources.LG
        Me.L302.Location = New System.Drawing.Point(169, 233)
        Me.L302.Name = "L302"
        Me.L302.Size = New System.Drawing.Size(320, 158)
        Me.L302.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.L302.TabIndex = 204
        Me.L302.TabStop = False
        '
        'Blender
        '
        Me.Blender.BackColor = System.Drawing.Color.Lime
        Me.Blender.Controls.Add(Me.Info)
        Me.Blender.Location = New System.Drawing.Point(45, 518)
        Me.Blender.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Blender.Name = "Blender"
        Me.Blender.Size = New System.Drawing.Size(174, 33)
        Me.Blender.TabIndex = 66
        Me.Blender.Visible = False
        '
        'Info
        '
        Me.Info.ForeColor = System.Drawing.Color.Blue
        Me.Info.Location = New System.Drawing.Point(11, 4)
        Me.Info.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Info.Name = "Info"
        Me.Info.Size = New System.Drawing.Size(71, 24)
        Me.Info.TabIndex = 66
        Me.Info.Text = "Blattnr"
        Me.Info.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'D_Save
        '
        Me.D_Save.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.D_Save.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.D_Save.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.D_Save.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.D_Save.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.D_Save.ForeColor = System.Drawing.Color.Black
        Me.D_Save.Location = New System.Drawing.Point(442, 544)
        Me.D_Save.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.D_Save.Name = "D_Save"
        Me.D_Save.Size = New System.Drawing.Size(18, 25)
        Me.D_Save.TabIndex = 52
        Me.D_Save.TabStop = False
        Me.D_Save.UseVisualStyleBackColor = True
        '
        'BlenderButton
        '
        Me.BlenderButton.BackColor = System.Drawing.Color.Lime
        Me.BlenderButton.Location = New System.Drawing.Point(45, 557)
        Me.BlenderButton.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BlenderButton.Name = "BlenderButton"
        Me.BlenderButton.Size = New System.Drawing.Size(174, 29)
        Me.BlenderButton.TabIndex = 68
        Me.BlenderButton.Visible = False
        '
        'I_AssemblyVersion
        '
        Me.I_AssemblyVersion.AutoSize = True
        Me.I_AssemblyVersion.ForeColor = System.Drawing.Color.Silver
        Me.I_AssemblyVersion.Location = New System.Drawing.Point(580, 545)
        Me.I_AssemblyVersion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.I_AssemblyVersion.Name = "I_AssemblyVersion"
        Me.I_AssemblyVersion.Size = New System.Drawing.Size(42, 13)
        Me.I_AssemblyVersion.TabIndex = 69
        Me.I_AssemblyVersion.Text = "Version"
        '
        'tab_ONLV
        '
        Me.tab_ONLV.AutoSize = True
        Me.tab_ONLV.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tab_ONLV.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tab_ONLV.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tab_ONLV.ForeColor = System.Drawing.Color.Black
        Me.tab_ONLV.Location = New System.Drawing.Point(414, 22)
        Me.tab_ONLV.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tab_ONLV.Name = "tab_ONLV"
        Me.tab_ONLV.Size = New System.Drawing.Size(48, 25)
        Me.tab_ONLV.TabIndex = 5
        Me.tab_ONLV.TabStop = False
        Me.tab_ONLV.Text = "ONLV"
        Me.tab_ONLV.UseVisualStyleBackColor = True
        '
        'pan_ONORM
        '
        Me.pan_ONORM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pan_ONORM.Controls.Add(Me.L200)
        Me.pan_ONORM.Location = New System.Drawing.Point(414, 53)
        Me.pan_ONORM.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.pan_ONORM.Name = "pan_ONORM"
        Me.pan_ONORM.Size = New System.Drawing.Size(208, 445)
        Me.pan_ONORM.TabIndex = 71
        Me.pan_ONORM.Visible = False
        '
        'L200
        '
        Me.L200.ForeColor = System.Drawing.Color.Black
        Me.L200.Location = New System.Drawing.Point(24, 13)
        Me.L200.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.L200.Name = "L200"
        Me.L200.Size = New System.Drawing.Size(154, 319)
        Me.L200.TabIndex = 201
        Me.L200.Text = "Hinweis"
        '
        'Info1
        '
        Me.Info1.BackColor = System.Drawing.Color.Transparent
        Me.Info1.ForeColor = System.Drawing.Color.Black
        Me.Info1.Location = New System.Drawing.Point(15, 3)
        Me.Info1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Info1.Name = "Info1"
        Me.Info1.Size = New System.Drawing.Size(60, 13)
        Me.Info1.TabIndex = 72
        Me.Info1.Text = "Info1"
        Me.Info1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Info2
        '
        Me.Info2.BackColor = System.Drawing.Color.Transparent
        Me.Info2.ForeColor = System.Drawing.Color.Blue
        Me.Info2.Location = New System.Drawing.Point(15, 19)
        Me.Info2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Info2.Name = "Info2"
        Me.Info2.Size = New System.Drawing.Size(60, 13)
        Me.Info2.TabIndex = 73
        Me.Info2.Text = "Info2"
        Me.Info2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Info3
        '
        Me.Info3.BackColor = System.Drawing.Color.Transparent
        Me.Info3.ForeColor = System.Drawing.Color.Blue
        Me.Info3.Location = New System.Drawing.Point(15, 33)
        Me.Info3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Info3.Name = "Info3"
        Me.Info3.Size = New System.Drawing.Size(60, 13)
        Me.Info3.TabIndex = 74
        Me.Info3.Text = "Info3"
        Me.Info3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(79, 3)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 77
        Me.Label1.Text = "Label1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Location = New System.Drawing.Point(79, 19)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 76
        Me.Label2.Text = "Label2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(79, 33)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 75
        Me.Label3.Text = "Label3"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'PanelInfo
        '
        Me.PanelInfo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PanelInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelInfo.Controls.Add(Me.Label4)
        Me.PanelInfo.Controls.Add(Me.Info1)
        Me.PanelInfo.Controls.Add(Me.Label1)
        Me.PanelInfo.Controls.Add(Me.Info2)
        Me.PanelInfo.Controls.Add(Me.Label2)
        Me.PanelInfo.Controls.Add(Me.Info3)
        Me.PanelInfo.Controls.Add(Me.Label3)
        Me.PanelInfo.Location = New System.Drawing.Point(675, 516)
        Me.PanelInfo.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.PanelInfo.Name = "PanelInfo"
        Me.PanelInfo.Size = New System.Drawing.Size(206, 48)
        Me.PanelInfo.TabIndex = 78
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.ForeColor = System.Drawing.Color.Red
        Me.Label4.Location = New System.Drawing.Point(131, 19)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 78
        Me.Label4.Text = "Label4"
        Me.Label4.Visible = False
        '
        'B_ErrorList
        '
        Me.B_ErrorList.AutoSize = True
        Me.B_ErrorList.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.B_ErrorList.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_ErrorList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B_ErrorList.ForeColor = System.Drawing.Color.Red
        Me.B_ErrorList.Location = New System.Drawing.Point(278, 545)
        Me.B_ErrorList.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.B_ErrorList.Name = "B_ErrorList"
        Me.B_ErrorList.Size = New System.Drawing.Size(50, 25)
        Me.B_ErrorList.TabIndex = 79
        Me.B_ErrorList.TabStop = False
        Me.B_ErrorList.Text = "Formel"
        Me.B_ErrorList.UseVisualStyleBackColor = True
        Me.B_ErrorList.Visible = False
        '
        'T113
        '
        Me.T113.BackColor = System.Drawing.Color.White
        Me.T113.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T113.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T113.ForeColor = System.Drawing.Color.Black
        Me.T113.Location = New System.Drawing.Point(199, 310)
        Me.T113.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T113.MaxLength = 9
        Me.T113.Name = "T113"
        Me.T113.Size = New System.Drawing.Size(28, 20)
        Me.T113.TabIndex = 126
        Me.T113.Tag = "Labels_Text"
        '
        'T110
        '
        Me.T110.BackColor = System.Drawing.Color.White
        Me.T110.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T110.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T110.ForeColor = System.Drawing.Color.Black
        Me.T110.Location = New System.Drawing.Point(200, 251)
        Me.T110.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T110.MaxLength = 9
        Me.T110.Name = "T110"
        Me.T110.Size = New System.Drawing.Size(28, 20)
        Me.T110.TabIndex = 122
        Me.T110.Tag = "Comments_Text"
        '
        'T109
        '
        Me.T109.BackColor = System.Drawing.Color.White
        Me.T109.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T109.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T109.ForeColor = System.Drawing.Color.Black
        Me.T109.Location = New System.Drawing.Point(200, 225)
        Me.T109.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T109.MaxLength = 9
        Me.T109.Name = "T109"
        Me.T109.Size = New System.Drawing.Size(28, 20)
        Me.T109.TabIndex = 120
        Me.T109.Tag = "Expression_Text"
        '
        'T108
        '
        Me.T108.BackColor = System.Drawing.Color.White
        Me.T108.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T108.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T108.ForeColor = System.Drawing.Color.Black
        Me.T108.Location = New System.Drawing.Point(199, 199)
        Me.T108.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T108.MaxLength = 9
        Me.T108.Name = "T108"
        Me.T108.Size = New System.Drawing.Size(28, 20)
        Me.T108.TabIndex = 118
        Me.T108.Tag = "Category_Text"
        '
        'T107
        '
        Me.T107.BackColor = System.Drawing.Color.White
        Me.T107.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T107.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T107.ForeColor = System.Drawing.Color.Black
        Me.T107.Location = New System.Drawing.Point(201, 171)
        Me.T107.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T107.MaxLength = 9
        Me.T107.Name = "T107"
        Me.T107.Size = New System.Drawing.Size(28, 20)
        Me.T107.TabIndex = 116
        Me.T107.Tag = "Description_Text"
        '
        'T106
        '
        Me.T106.BackColor = System.Drawing.Color.White
        Me.T106.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T106.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T106.ForeColor = System.Drawing.Color.Black
        Me.T106.Location = New System.Drawing.Point(201, 148)
        Me.T106.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T106.MaxLength = 9
        Me.T106.Name = "T106"
        Me.T106.Size = New System.Drawing.Size(28, 20)
        Me.T106.TabIndex = 114
        Me.T106.Tag = "Sheet_Text"
        '
        'T105
        '
        Me.T105.BackColor = System.Drawing.Color.White
        Me.T105.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T105.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T105.ForeColor = System.Drawing.Color.Black
        Me.T105.Location = New System.Drawing.Point(203, 127)
        Me.T105.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T105.MaxLength = 9
        Me.T105.Name = "T105"
        Me.T105.Size = New System.Drawing.Size(28, 20)
        Me.T105.TabIndex = 112
        Me.T105.Tag = "Drawing_Text"
        '
        'T104
        '
        Me.T104.BackColor = System.Drawing.Color.White
        Me.T104.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T104.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T104.ForeColor = System.Drawing.Color.Black
        Me.T104.Location = New System.Drawing.Point(201, 101)
        Me.T104.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T104.MaxLength = 9
        Me.T104.Name = "T104"
        Me.T104.Size = New System.Drawing.Size(28, 20)
        Me.T104.TabIndex = 110
        Me.T104.Tag = "NameBOQ_Text"
        '
        'T103
        '
        Me.T103.BackColor = System.Drawing.Color.White
        Me.T103.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T103.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T103.ForeColor = System.Drawing.Color.Black
        Me.T103.Location = New System.Drawing.Point(201, 79)
        Me.T103.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T103.MaxLength = 9
        Me.T103.Name = "T103"
        Me.T103.Size = New System.Drawing.Size(28, 20)
        Me.T103.TabIndex = 108
        Me.T103.Tag = "NameProject_Text"
        '
        'T102
        '
        Me.T102.BackColor = System.Drawing.Color.White
        Me.T102.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.T102.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.T102.ForeColor = System.Drawing.Color.Black
        Me.T102.Location = New System.Drawing.Point(201, 55)
        Me.T102.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.T102.MaxLength = 9
        Me.T102.Name = "T102"
        Me.T102.Size = New System.Drawing.Size(28, 20)
        Me.T102.TabIndex = 106
        Me.T102.Tag = "OnlyTotals_Text"
        '
        'Formexport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(1266, 610)
        Me.Controls.Add(Me.B_ErrorList)
        Me.Controls.Add(Me.PanelInfo)
        Me.Controls.Add(Me.pan_ONORM)
        Me.Controls.Add(Me.tab_ONLV)
        Me.Controls.Add(Me.I_AssemblyVersion)
        Me.Controls.Add(Me.BlenderButton)
        Me.Controls.Add(Me.D_Save)
        Me.Controls.Add(Me.Blender)
        Me.Controls.Add(Me.pan_EXCEL)
        Me.Controls.Add(Me.B_Cancel)
        Me.Controls.Add(Me.B_Save)
        Me.Controls.Add(Me.Aktiv)
        Me.Controls.Add(Me.tab_00)
        Me.Controls.Add(Me.tab_Excel)
        Me.Controls.Add(Me.tab_X31)
        Me.Controls.Add(Me.tab_DA12)
        Me.Controls.Add(Me.tab_DA11s)
        Me.Controls.Add(Me.tab_DA11)
        Me.Controls.Add(Me.pan_GAEB)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Formexport"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Export"
        Me.pan_GAEB.ResumeLayout(False)
        Me.pan_GAEB.PerformLayout()
        CType(Me.T101, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.T100, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pan_EXCEL.ResumeLayout(False)
        Me.pan_EXCEL.PerformLayout()
        Me.VorlagenHG.ResumeLayout(False)
        CType(Me.L302, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Blender.ResumeLayout(False)
        Me.pan_ONORM.ResumeLayout(False)
        Me.PanelInfo.ResumeLayout(False)
        Me.PanelInfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
