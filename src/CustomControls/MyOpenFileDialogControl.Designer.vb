Namespace CustomControls
Partial Class MyOpenFileDialogControl
    Inherits FileDialogExtenders.FileDialogControlBase

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Private Sub InitializeComponent(ByVal nFontRegular As Font, ByVal nFontBold As Font, ByVal nVersion As String)
        Me.components = New System.ComponentModel.Container()
        Me.LinieLinks = New System.Windows.Forms.PictureBox()
        Me.Label0 = New System.Windows.Forms.Label()
        Me.Label001 = New System.Windows.Forms.Label()
        Me.Label002 = New System.Windows.Forms.Label()
        Me.Label003 = New System.Windows.Forms.Label()
        Me.Label004 = New System.Windows.Forms.Label()
        Me.Label005 = New System.Windows.Forms.Label()
        Me.Label006 = New System.Windows.Forms.Label()
        Me.Label007 = New System.Windows.Forms.Label()
        Me.Label008 = New System.Windows.Forms.Label()
        Me.Label009 = New System.Windows.Forms.Label()
        Me.Label010 = New System.Windows.Forms.Label()
        Me.Label011 = New System.Windows.Forms.Label()
        Me.Label012 = New System.Windows.Forms.Label()
        Me.Label021 = New System.Windows.Forms.Label()
        Me.Label022 = New System.Windows.Forms.Label()
        Me.Label023 = New System.Windows.Forms.Label()
        Me.Label101 = New System.Windows.Forms.Label()
        Me.Label102 = New System.Windows.Forms.Label()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.Label104 = New System.Windows.Forms.Label()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.Label123 = New System.Windows.Forms.Label()
        Me.I_AssemblyVersion = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.LinieLinks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LinieLinks
        '
        Me.LinieLinks.BackColor = System.Drawing.SystemColors.ControlDark
        Me.LinieLinks.Dock = System.Windows.Forms.DockStyle.Left
        Me.LinieLinks.Location = New System.Drawing.Point(0, 0)
        Me.LinieLinks.Name = "LinieLinks"
        Me.LinieLinks.Size = New System.Drawing.Size(1, 446)
        Me.LinieLinks.TabIndex = 0
        Me.LinieLinks.TabStop = False
        '
        'Label0
        '
        Me.Label0.AutoSize = True
        Me.Label0.ForeColor = System.Drawing.Color.Red
        Me.Label0.Location = New System.Drawing.Point(10, 10)
        Me.Label0.Name = "Label0"
        Me.Label0.Size = New System.Drawing.Size(189, 13)
        Me.Label0.TabIndex = 26
        Me.Label0.Text = "Datei-Informationen werden gelesen ..."
        Me.Label0.Font = nFontRegular
        '
        'Label001
        '
        Me.Label001.AutoSize = True
        Me.Label001.Location = New System.Drawing.Point(10, 40)
        Me.Label001.Name = "Label001"
        Me.Label001.Size = New System.Drawing.Size(74, 13)
        Me.Label001.TabIndex = 2
        Me.Label001.Text = "Projekt Name:"
        Me.Label001.Font = nFontRegular
        '
        'Label002
        '
        Me.Label002.AutoSize = True
        Me.Label002.Location = New System.Drawing.Point(10, 60)
        Me.Label002.Name = "Label002"
        Me.Label002.Size = New System.Drawing.Size(108, 13)
        Me.Label002.TabIndex = 3
        Me.Label002.Text = "Projekt Bezeichnung:"
        Me.Label002.Font = nFontRegular
        '
        'Label003
        '
        Me.Label003.AutoSize = True
        Me.Label003.Location = New System.Drawing.Point(10, 80)
        Me.Label003.Name = "Label003"
        Me.Label003.Size = New System.Drawing.Size(51, 13)
        Me.Label003.TabIndex = 6
        Me.Label003.Text = "Datenart:"
        Me.Label003.Font = nFontRegular
        '
        'Label004
        '
        Me.Label004.AutoSize = True
        Me.Label004.Location = New System.Drawing.Point(10, 100)
        Me.Label004.Name = "Label004"
        Me.Label004.Size = New System.Drawing.Size(109, 13)
        Me.Label004.TabIndex = 7
        Me.Label004.Text = "Ordungszahl Struktur:"
        Me.Label004.Font = nFontRegular
        '
        'Label005
        '
        Me.Label005.AutoSize = True
        Me.Label005.Location = New System.Drawing.Point(10, 130)
        Me.Label005.Name = "Label005"
        Me.Label005.Size = New System.Drawing.Size(54, 13)
        Me.Label005.TabIndex = 33
        Me.Label005.Text = "LV Name:"
        Me.Label005.Font = nFontRegular
        '
        'Label006
        '
        Me.Label006.AutoSize = True
        Me.Label006.Location = New System.Drawing.Point(10, 150)
        Me.Label006.Name = "Label006"
        Me.Label006.Size = New System.Drawing.Size(88, 13)
        Me.Label006.TabIndex = 22
        Me.Label006.Text = "LV-Bezeichnung:"
        Me.Label006.Font = nFontRegular
        '
        'Label007
        '
        Me.Label007.AutoSize = True
        Me.Label007.Location = New System.Drawing.Point(10, 170)
        Me.Label007.Name = "Label007"
        Me.Label007.Size = New System.Drawing.Size(57, 13)
        Me.Label007.TabIndex = 23
        Me.Label007.Text = "LV Datum:"
        Me.Label007.Font = nFontRegular
        '
        'Label008
        '
        Me.Label008.AutoSize = True
        Me.Label008.Location = New System.Drawing.Point(10, 190)
        Me.Label008.Name = "Label008"
        Me.Label008.Size = New System.Drawing.Size(84, 13)
        Me.Label008.TabIndex = 44
        Me.Label008.Text = "Währung (Kurz):"
        Me.Label008.Font = nFontRegular
        '
        'Label009
        '
        Me.Label009.AutoSize = True
        Me.Label009.Location = New System.Drawing.Point(10, 210)
        Me.Label009.Name = "Label009"
        Me.Label009.Size = New System.Drawing.Size(87, 13)
        Me.Label009.TabIndex = 40
        Me.Label009.Text = "Währung (Lang):"
        Me.Label009.Font = nFontRegular
        '
        'Label010
        '
        Me.Label010.AutoSize = True
        Me.Label010.Location = New System.Drawing.Point(10, 230)
        Me.Label010.Name = "Label010"
        Me.Label010.Size = New System.Drawing.Size(65, 13)
        Me.Label010.TabIndex = 41
        Me.Label010.Text = "Anzahl Titel:"
        Me.Label010.Font = nFontRegular
        '
        'Label011
        '
        Me.Label011.AutoSize = True
        Me.Label011.Location = New System.Drawing.Point(10, 250)
        Me.Label011.Name = "Label011"
        Me.Label011.Size = New System.Drawing.Size(94, 13)
        Me.Label011.TabIndex = 51
        Me.Label011.Text = "Anzahl Positionen:"
        Me.Label011.Font = nFontRegular
        '
        'Label012
        '
        Me.Label012.AutoSize = True
        Me.Label012.Location = New System.Drawing.Point(10, 270)
        Me.Label012.Name = "Label012"
        Me.Label012.Size = New System.Drawing.Size(111, 13)
        Me.Label012.TabIndex = 53
        Me.Label012.Text = "Anzahl Bemerkungen:"
        Me.Label012.Font = nFontRegular
        '
        'Label021
        '
        Me.Label021.AutoSize = True
        Me.Label021.Location = New System.Drawing.Point(10, 300)
        Me.Label021.Name = "Label021"
        Me.Label021.Size = New System.Drawing.Size(77, 13)
        Me.Label021.TabIndex = 1
        Me.Label021.Text = "GAEB-Version:"
        Me.Label021.Font = nFontRegular
        '
        'Label022
        '
        Me.Label022.AutoSize = True
        Me.Label022.Location = New System.Drawing.Point(10, 320)
        Me.Label022.Name = "Label022"
        Me.Label022.Size = New System.Drawing.Size(88, 13)
        Me.Label022.TabIndex = 4
        Me.Label022.Text = "Programm Name:"
        Me.Label022.Font = nFontRegular
        '
        'Label023
        '
        Me.Label023.AutoSize = True
        Me.Label023.Location = New System.Drawing.Point(10, 340)
        Me.Label023.Name = "Label023"
        Me.Label023.Size = New System.Drawing.Size(94, 13)
        Me.Label023.TabIndex = 5
        Me.Label023.Text = "Programm System:"
        Me.Label023.Font = nFontRegular
        '
        'Label101
        '
        Me.Label101.AutoSize = True
        Me.Label101.Location = New System.Drawing.Point(145, 40)
        Me.Label101.Name = "Label101"
        Me.Label101.Size = New System.Drawing.Size(27, 13)
        Me.Label101.TabIndex = 20
        Me.Label101.Text = "xxxx"
        Me.Label101.Font = nFontRegular
        '
        'Label102
        '
        Me.Label102.AutoSize = True
        Me.Label102.Location = New System.Drawing.Point(145, 60)
        Me.Label102.Name = "Label102"
        Me.Label102.Size = New System.Drawing.Size(27, 13)
        Me.Label102.TabIndex = 19
        Me.Label102.Text = "xxxx"
        Me.Label102.Font = nFontRegular
        '
        'Label103
        '
        Me.Label103.AutoSize = True
        Me.Label103.Location = New System.Drawing.Point(145, 80)
        Me.Label103.Name = "Label103"
        Me.Label103.Size = New System.Drawing.Size(27, 13)
        Me.Label103.TabIndex = 16
        Me.Label103.Text = "xxxx"
        Me.Label103.Font = nFontRegular
        '
        'Label104
        '
        Me.Label104.AutoSize = True
        Me.Label104.Location = New System.Drawing.Point(145, 100)
        Me.Label104.Name = "Label104"
        Me.Label104.Size = New System.Drawing.Size(31, 13)
        Me.Label104.TabIndex = 15
        Me.Label104.Text = "xxxx"
        Me.Label104.Font = nFontBold
        '
        'Label105
        '
        Me.Label105.AutoSize = True
        Me.Label105.Location = New System.Drawing.Point(145, 130)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(27, 13)
        Me.Label105.TabIndex = 34
        Me.Label105.Text = "xxxx"
        Me.Label105.Font = nFontRegular
        '
        'Label106
        '
        Me.Label106.AutoSize = True
        Me.Label106.Location = New System.Drawing.Point(145, 150)
        Me.Label106.Name = "Label106"
        Me.Label106.Size = New System.Drawing.Size(27, 13)
        Me.Label106.TabIndex = 25
        Me.Label106.Text = "xxxx"
        Me.Label106.Font = nFontRegular
        '
        'Label107
        '
        Me.Label107.AutoSize = True
        Me.Label107.Location = New System.Drawing.Point(145, 170)
        Me.Label107.Name = "Label107"
        Me.Label107.Size = New System.Drawing.Size(27, 13)
        Me.Label107.TabIndex = 24
        Me.Label107.Text = "xxxx"
        Me.Label107.Font = nFontRegular
        '
        'Label108
        '
        Me.Label108.AutoSize = True
        Me.Label108.Location = New System.Drawing.Point(145, 190)
        Me.Label108.Name = "Label108"
        Me.Label108.Size = New System.Drawing.Size(27, 13)
        Me.Label108.TabIndex = 45
        Me.Label108.Text = "xxxx"
        Me.Label108.Font = nFontRegular
        '
        'Label109
        '
        Me.Label109.AutoSize = True
        Me.Label109.Location = New System.Drawing.Point(145, 210)
        Me.Label109.Name = "Label109"
        Me.Label109.Size = New System.Drawing.Size(27, 13)
        Me.Label109.TabIndex = 43
        Me.Label109.Text = "xxxx"
        Me.Label109.Font = nFontRegular
        '
        'Label110
        '
        Me.Label110.AutoSize = True
        Me.Label110.Location = New System.Drawing.Point(145, 230)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(27, 13)
        Me.Label110.TabIndex = 42
        Me.Label110.Text = "xxxx"
        Me.Label110.Font = nFontRegular
        '
        'Label111
        '
        Me.Label111.AutoSize = True
        Me.Label111.Location = New System.Drawing.Point(145, 250)
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(27, 13)
        Me.Label111.TabIndex = 52
        Me.Label111.Text = "xxxx"
        Me.Label111.Font = nFontRegular
        '
        'Label112
        '
        Me.Label112.AutoSize = True
        Me.Label112.Location = New System.Drawing.Point(145, 270)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(27, 13)
        Me.Label112.TabIndex = 54
        Me.Label112.Text = "xxxx"
        Me.Label112.Font = nFontRegular
        '
        'Label121
        '
        Me.Label121.AutoSize = True
        Me.Label121.Location = New System.Drawing.Point(145, 300)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(27, 13)
        Me.Label121.TabIndex = 21
        Me.Label121.Text = "xxxx"
        Me.Label121.Font = nFontRegular
        '
        'Label122
        '
        Me.Label122.AutoSize = True
        Me.Label122.Location = New System.Drawing.Point(145, 320)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(27, 13)
        Me.Label122.TabIndex = 18
        Me.Label122.Text = "xxxx"
        Me.Label122.Font = nFontRegular
        '
        'Label123
        '
        Me.Label123.AutoSize = True
        Me.Label123.Location = New System.Drawing.Point(145, 340)
        Me.Label123.Name = "Label123"
        Me.Label123.Size = New System.Drawing.Size(27, 13)
        Me.Label123.TabIndex = 17
        Me.Label123.Text = "xxxx"
        Me.Label123.Font = nFontRegular
        '
        'I_AssemblyVersion
        '
        Me.I_AssemblyVersion.AutoSize = True
        Me.I_AssemblyVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.I_AssemblyVersion.Location = New System.Drawing.Point(320, 10)
        Me.I_AssemblyVersion.Name = "I_AssemblyVersion"
        Me.I_AssemblyVersion.Size = New System.Drawing.Size(27, 13)
        Me.I_AssemblyVersion.TabIndex = 17
        Me.I_AssemblyVersion.Text = nVersion
        Me.I_AssemblyVersion.Font = nFontRegular
        Me.I_AssemblyVersion.ForeColor = System.Drawing.Color.Silver
        '
        'MyOpenFileDialogControl
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.Label0)
        Me.Controls.Add(Me.Label001)
        Me.Controls.Add(Me.Label002)
        Me.Controls.Add(Me.Label003)
        Me.Controls.Add(Me.Label004)
        Me.Controls.Add(Me.Label005)
        Me.Controls.Add(Me.Label006)
        Me.Controls.Add(Me.Label007)
        Me.Controls.Add(Me.Label008)
        Me.Controls.Add(Me.Label009)
        Me.Controls.Add(Me.Label010)
        Me.Controls.Add(Me.Label011)
        Me.Controls.Add(Me.Label012)
        Me.Controls.Add(Me.Label021)
        Me.Controls.Add(Me.Label022)
        Me.Controls.Add(Me.Label023)
        Me.Controls.Add(Me.Label101)
        Me.Controls.Add(Me.Label102)
        Me.Controls.Add(Me.Label103)
        Me.Controls.Add(Me.Label104)
        Me.Controls.Add(Me.Label105)
        Me.Controls.Add(Me.Label106)
        Me.Controls.Add(Me.Label107)
        Me.Controls.Add(Me.Label108)
        Me.Controls.Add(Me.Label109)
        Me.Controls.Add(Me.Label110)
        Me.Controls.Add(Me.Label111)
        Me.Controls.Add(Me.Label112)
        Me.Controls.Add(Me.Label121)
        Me.Controls.Add(Me.Label122)
        Me.Controls.Add(Me.Label123)
        Me.Controls.Add(Me.I_AssemblyVersion)
        Me.Controls.Add(Me.LinieLinks)
        Me.FileDlgCaption = ""
        Me.FileDlgDefaultExt = ""
        Me.FileDlgDefaultViewMode = CType(28716, Win32Types.FolderViewMode)
        Me.FileDlgEnableOkBtn = False
        Me.FileDlgFilter = ""
        Me.FileDlgOkCaption = ""
        Me.FileDlgStartLocation = CType(1, FileDialogExtenders.AddonWindowLocation)
        Me.FileDlgType = CType(0, Win32Types.FileDialogType)
        Me.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Name = "MyOpenFileDialogControl"
        Me.Size = New System.Drawing.Size(375, 446)
        CType(Me.LinieLinks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LinieLinks As System.Windows.Forms.PictureBox
    Friend WithEvents Label0 As System.Windows.Forms.Label
    Friend WithEvents Label001 As System.Windows.Forms.Label
    Friend WithEvents Label002 As System.Windows.Forms.Label
    Friend WithEvents Label003 As System.Windows.Forms.Label
    Friend WithEvents Label004 As System.Windows.Forms.Label
    Friend WithEvents Label005 As System.Windows.Forms.Label
    Friend WithEvents Label006 As System.Windows.Forms.Label
    Friend WithEvents Label007 As System.Windows.Forms.Label
    Friend WithEvents Label008 As System.Windows.Forms.Label
    Friend WithEvents Label009 As System.Windows.Forms.Label
    Friend WithEvents Label010 As System.Windows.Forms.Label
    Friend WithEvents Label011 As System.Windows.Forms.Label
    Friend WithEvents Label012 As System.Windows.Forms.Label
    Friend WithEvents Label021 As System.Windows.Forms.Label
    Friend WithEvents Label022 As System.Windows.Forms.Label
    Friend WithEvents Label023 As System.Windows.Forms.Label
    Friend WithEvents Label101 As System.Windows.Forms.Label
    Friend WithEvents Label102 As System.Windows.Forms.Label
    Friend WithEvents Label103 As System.Windows.Forms.Label
    Friend WithEvents Label104 As System.Windows.Forms.Label
    Friend WithEvents Label105 As System.Windows.Forms.Label
    Friend WithEvents Label106 As System.Windows.Forms.Label
    Friend WithEvents Label107 As System.Windows.Forms.Label
    Friend WithEvents Label108 As System.Windows.Forms.Label
    Friend WithEvents Label109 As System.Windows.Forms.Label
    Friend WithEvents Label110 As System.Windows.Forms.Label
    Friend WithEvents Label111 As System.Windows.Forms.Label
    Friend WithEvents Label112 As System.Windows.Forms.Label
    Friend WithEvents Label121 As System.Windows.Forms.Label
    Friend WithEvents Label122 As System.Windows.Forms.Label
    Friend WithEvents Label123 As System.Windows.Forms.Label
    Friend WithEvents I_AssemblyVersion As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
End Namespace
