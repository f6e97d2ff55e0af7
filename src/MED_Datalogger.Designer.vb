Partial Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MED_Datalogger))
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MenüToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DruckenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExcelcsvToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PdfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlleIncsvToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlleInxlsxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlleInpdfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UhrstellenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SoftwareaktualisierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlleDateienSchließenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpracheToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeutschToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnglischToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FrenchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EinstellungenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogBeschreibungEingebenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DateibeschreibungEingebenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DateiAusDatenbankLöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KopfdatenÄndernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PortWählenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FenviviaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeriennummerSendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.PrintDialog2 = New System.Windows.Forms.PrintDialog()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.RichTextBox4 = New System.Windows.Forms.Label()
        Me.TransparentDataGridView1 = New System.Windows.Forms.DataGridView()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.RichTextBox2 = New WindowsApplication1.TransparentRichTextBox()
        Me.RichTextBox1 = New WindowsApplication1.TransparentRichTextBox()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TransparentDataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboBox1
        '
        Me.ComboBox1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(12, 60)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(221, 22)
        Me.ComboBox1.Sorted = True
        Me.ComboBox1.TabIndex = 2
        Me.ComboBox1.Text = "Gerät Wählen"
        '
        'ComboBox2
        '
        Me.ComboBox2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(239, 60)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(359, 22)
        Me.ComboBox2.TabIndex = 3
        Me.ComboBox2.Text = "Datei Wählen"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(1501, 740)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 25)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Beenden"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(604, 58)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(120, 25)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "Daten laden"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenüToolStripMenuItem, Me.EinstellungenToolStripMenuItem, Me.PortWählenToolStripMenuItem, Me.FenviviaToolStripMenuItem, Me.InformationToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1579, 24)
        Me.MenuStrip1.TabIndex = 9
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MenüToolStripMenuItem
        '
        Me.MenüToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DruckenToolStripMenuItem, Me.ExportierenToolStripMenuItem, Me.UhrstellenToolStripMenuItem, Me.SoftwareaktualisierenToolStripMenuItem, Me.AlleDateienSchließenToolStripMenuItem, Me.SpracheToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.MenüToolStripMenuItem.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenüToolStripMenuItem.Name = "MenüToolStripMenuItem"
        Me.MenüToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me.MenüToolStripMenuItem.Text = "Datei"
        '
        'DruckenToolStripMenuItem
        '
        Me.DruckenToolStripMenuItem.Name = "DruckenToolStripMenuItem"
        Me.DruckenToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.DruckenToolStripMenuItem.Text = "Drucken"
        '
        'ExportierenToolStripMenuItem
        '
        Me.ExportierenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExcelcsvToolStripMenuItem, Me.ExcelToolStripMenuItem, Me.PdfToolStripMenuItem, Me.AlleIncsvToolStripMenuItem, Me.AlleInxlsxToolStripMenuItem, Me.AlleInpdfToolStripMenuItem})
        Me.ExportierenToolStripMenuItem.Name = "ExportierenToolStripMenuItem"
        Me.ExportierenToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.ExportierenToolStripMenuItem.Text = "Exportieren"
        '
        'ExcelcsvToolStripMenuItem
        '
        Me.ExcelcsvToolStripMenuItem.Name = "ExcelcsvToolStripMenuItem"
        Me.ExcelcsvToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.ExcelcsvToolStripMenuItem.Text = ".csv"
        '
        'ExcelToolStripMenuItem
        '
        Me.ExcelToolStripMenuItem.Name = "ExcelToolStripMenuItem"
        Me.ExcelToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.ExcelToolStripMenuItem.Text = ".xlsx"
        '
        'PdfToolStripMenuItem
        '
        Me.PdfToolStripMenuItem.Name = "PdfToolStripMenuItem"
        Me.PdfToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.PdfToolStripMenuItem.Text = ".pdf"
        '
        'AlleIncsvToolStripMenuItem
        '
        Me.AlleIncsvToolStripMenuItem.Name = "AlleIncsvToolStripMenuItem"
        Me.AlleIncsvToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.AlleIncsvToolStripMenuItem.Text = "alle in .csv"
        '
        'AlleInxlsxToolStripMenuItem
        '
        Me.AlleInxlsxToolStripMenuItem.Name = "AlleInxlsxToolStripMenuItem"
        Me.AlleInxlsxToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.AlleInxlsxToolStripMenuItem.Text = "alle in .xlsx"
        '
        'AlleInpdfToolStripMenuItem
        '
        Me.AlleInpdfToolStripMenuItem.Name = "AlleInpdfToolStripMenuItem"
        Me.AlleInpdfToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.AlleInpdfToolStripMenuItem.Text = "alle in .pdf"
        '
        'UhrstellenToolStripMenuItem
        '
        Me.UhrstellenToolStripMenuItem.Name = "UhrstellenToolStripMenuItem"
        Me.UhrstellenToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.UhrstellenToolStripMenuItem.Text = "Uhr synchronisieren"
        '
        'SoftwareaktualisierenToolStripMenuItem
        '
        Me.SoftwareaktualisierenToolStripMenuItem.Name = "SoftwareaktualisierenToolStripMenuItem"
        Me.SoftwareaktualisierenToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.SoftwareaktualisierenToolStripMenuItem.Text = "Softwareaktualisieren"
        '
        'AlleDateienSchließenToolStripMenuItem
        '
        Me.AlleDateienSchließenToolStripMenuItem.Name = "AlleDateienSchließenToolStripMenuItem"
        Me.AlleDateienSchließenToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.AlleDateienSchließenToolStripMenuItem.Text = "Alle Dateien schließen"
        '
        'SpracheToolStripMenuItem
        '
        Me.SpracheToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeutschToolStripMenuItem, Me.EnglischToolStripMenuItem, Me.FrenchToolStripMenuItem})
        Me.SpracheToolStripMenuItem.Name = "SpracheToolStripMenuItem"
        Me.SpracheToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.SpracheToolStripMenuItem.Text = "Sprache"
        '
        'DeutschToolStripMenuItem
        '
        Me.DeutschToolStripMenuItem.Name = "DeutschToolStripMenuItem"
        Me.DeutschToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.DeutschToolStripMenuItem.Text = "Deutsch"
        '
        'EnglischToolStripMenuItem
        '
        Me.EnglischToolStripMenuItem.Name = "EnglischToolStripMenuItem"
        Me.EnglischToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.EnglischToolStripMenuItem.Text = "Englisch"
        '
        'FrenchToolStripMenuItem
        '
        Me.FrenchToolStripMenuItem.Name = "FrenchToolStripMenuItem"
        Me.FrenchToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.FrenchToolStripMenuItem.Text = "Französisch"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.ExitToolStripMenuItem.Text = "Beenden"
        '
        'EinstellungenToolStripMenuItem
        '
        Me.EinstellungenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LogBeschreibungEingebenToolStripMenuItem, Me.DateibeschreibungEingebenToolStripMenuItem, Me.DateiAusDatenbankLöschenToolStripMenuItem, Me.KopfdatenÄndernToolStripMenuItem})
        Me.EinstellungenToolStripMenuItem.Name = "EinstellungenToolStripMenuItem"
        Me.EinstellungenToolStripMenuItem.Size = New System.Drawing.Size(75, 20)
        Me.EinstellungenToolStripMenuItem.Text = "Bearbeiten"
        '
        'LogBeschreibungEingebenToolStripMenuItem
        '
        Me.LogBeschreibungEingebenToolStripMenuItem.Name = "LogBeschreibungEingebenToolStripMenuItem"
        Me.LogBeschreibungEingebenToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.LogBeschreibungEingebenToolStripMenuItem.Text = "Gerätebeschreibung eingeben"
        '
        'DateibeschreibungEingebenToolStripMenuItem
        '
        Me.DateibeschreibungEingebenToolStripMenuItem.Name = "DateibeschreibungEingebenToolStripMenuItem"
        Me.DateibeschreibungEingebenToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.DateibeschreibungEingebenToolStripMenuItem.Text = "Dateibeschreibung eingeben"
        '
        'DateiAusDatenbankLöschenToolStripMenuItem
        '
        Me.DateiAusDatenbankLöschenToolStripMenuItem.Name = "DateiAusDatenbankLöschenToolStripMenuItem"
        Me.DateiAusDatenbankLöschenToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.DateiAusDatenbankLöschenToolStripMenuItem.Text = "Datei aus Datenbank löschen"
        '
        'KopfdatenÄndernToolStripMenuItem
        '
        Me.KopfdatenÄndernToolStripMenuItem.Name = "KopfdatenÄndernToolStripMenuItem"
        Me.KopfdatenÄndernToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.KopfdatenÄndernToolStripMenuItem.Text = "Kopfdaten ändern"
        '
        'PortWählenToolStripMenuItem
        '
        Me.PortWählenToolStripMenuItem.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PortWählenToolStripMenuItem.Name = "PortWählenToolStripMenuItem"
        Me.PortWählenToolStripMenuItem.Size = New System.Drawing.Size(84, 20)
        Me.PortWählenToolStripMenuItem.Text = "Port wählen"
        '
        'FenviviaToolStripMenuItem
        '
        Me.FenviviaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SeriennummerSendenToolStripMenuItem})
        Me.FenviviaToolStripMenuItem.Name = "FenviviaToolStripMenuItem"
        Me.FenviviaToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
        Me.FenviviaToolStripMenuItem.Text = "Fenvivia"
        '
        'SeriennummerSendenToolStripMenuItem
        '
        Me.SeriennummerSendenToolStripMenuItem.CheckOnClick = True
        Me.SeriennummerSendenToolStripMenuItem.Name = "SeriennummerSendenToolStripMenuItem"
        Me.SeriennummerSendenToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.SeriennummerSendenToolStripMenuItem.Text = "Seriennummer senden"
        '
        'InformationToolStripMenuItem
        '
        Me.InformationToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VersionToolStripMenuItem})
        Me.InformationToolStripMenuItem.Name = "InformationToolStripMenuItem"
        Me.InformationToolStripMenuItem.Size = New System.Drawing.Size(82, 20)
        Me.InformationToolStripMenuItem.Text = "Information"
        '
        'VersionToolStripMenuItem
        '
        Me.VersionToolStripMenuItem.Name = "VersionToolStripMenuItem"
        Me.VersionToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.VersionToolStripMenuItem.Text = "Version 24.0327"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(13, 740)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 14)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Label1"
        Me.Label1.Visible = False
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'PrintDialog2
        '
        Me.PrintDialog2.UseEXDialog = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.PictureBox2.BackColor = System.Drawing.Color.White
        Me.PictureBox2.BackgroundImage = My.Resources.Resources.Bluetooth2
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox2.Location = New System.Drawing.Point(1167, 99)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Padding = New System.Windows.Forms.Padding(50, 54, 50, 54)
        Me.PictureBox2.Size = New System.Drawing.Size(100, 100)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 13
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.MPT_Logo_RGB1
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(1278, 30)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(50, 54, 50, 54)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(298, 170)
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(12, 38)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 14)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Gerät:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(239, 38)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 14)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Datei:"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(604, 89)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(202, 23)
        Me.Button2.TabIndex = 16
        Me.Button2.Text = "Ausgewählte Datei schließen"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(731, 58)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 17
        Me.Button4.Text = "Abbrechen"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(13, 754)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 14)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Label4"
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'RichTextBox4
        '
        Me.RichTextBox4.AutoSize = True
        Me.RichTextBox4.BackColor = System.Drawing.Color.Transparent
        Me.RichTextBox4.ForeColor = System.Drawing.Color.White
        Me.RichTextBox4.Location = New System.Drawing.Point(633, 119)
        Me.RichTextBox4.Name = "RichTextBox4"
        Me.RichTextBox4.Size = New System.Drawing.Size(0, 14)
        Me.RichTextBox4.TabIndex = 19
        '
        'TransparentDataGridView1
        '
        Me.TransparentDataGridView1.AllowUserToAddRows = False
        Me.TransparentDataGridView1.AllowUserToDeleteRows = False
        Me.TransparentDataGridView1.AllowUserToOrderColumns = True
        Me.TransparentDataGridView1.AllowUserToResizeRows = False
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        Me.TransparentDataGridView1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.TransparentDataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TransparentDataGridView1.BackgroundColor = System.Drawing.Color.DimGray
        Me.TransparentDataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.TransparentDataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.TransparentDataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TransparentDataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.TransparentDataGridView1.Location = New System.Drawing.Point(12, 206)
        Me.TransparentDataGridView1.MaximumSize = New System.Drawing.Size(3000, 1000)
        Me.TransparentDataGridView1.MinimumSize = New System.Drawing.Size(100, 100)
        Me.TransparentDataGridView1.Name = "TransparentDataGridView1"
        Me.TransparentDataGridView1.ReadOnly = True
        Me.TransparentDataGridView1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TransparentDataGridView1.RowHeadersVisible = False
        Me.TransparentDataGridView1.RowHeadersWidth = 200
        Me.TransparentDataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TransparentDataGridView1.Size = New System.Drawing.Size(1565, 518)
        Me.TransparentDataGridView1.TabIndex = 4
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(812, 59)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 20)
        Me.TextBox1.TabIndex = 22
        Me.TextBox1.Visible = False
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(918, 58)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(88, 23)
        Me.Button5.TabIndex = 23
        Me.Button5.Text = "Übernehmen"
        Me.Button5.UseVisualStyleBackColor = True
        Me.Button5.Visible = False
        '
        'RichTextBox2
        '
        Me.RichTextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox2.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.RichTextBox2.ForeColor = System.Drawing.Color.White
        Me.RichTextBox2.Location = New System.Drawing.Point(239, 100)
        Me.RichTextBox2.Name = "RichTextBox2"
        Me.RichTextBox2.ReadOnly = True
        Me.RichTextBox2.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.RichTextBox2.Size = New System.Drawing.Size(359, 96)
        Me.RichTextBox2.TabIndex = 21
        Me.RichTextBox2.Text = ""
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.RichTextBox1.ForeColor = System.Drawing.Color.White
        Me.RichTextBox1.Location = New System.Drawing.Point(15, 100)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.RichTextBox1.Size = New System.Drawing.Size(218, 103)
        Me.RichTextBox1.TabIndex = 20
        Me.RichTextBox1.Text = ""
        '
        'MED_Datalogger
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.DarkBlue
        Me.BackgroundImage = My.Resources.Resources.grey_wash_wall
        Me.ClientSize = New System.Drawing.Size(1589, 792)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.RichTextBox2)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.RichTextBox4)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ComboBox2)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.TransparentDataGridView1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MED_Datalogger"
        Me.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TransparentDataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox

End Class
