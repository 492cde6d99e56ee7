Partial Class FrmMailMarketing
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMailMarketing))
        Me.WBPreview = New System.Windows.Forms.WebBrowser()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CmbTemplate = New System.Windows.Forms.ComboBox()
        Me.BtnEmailTemplate = New System.Windows.Forms.Button()
        Me.BtnLoadCustomField = New System.Windows.Forms.Button()
        Me.CmbGroups = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.DGVCustomFields = New System.Windows.Forms.DataGridView()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabClienti = New System.Windows.Forms.TabPage()
        Me.LblAlert = New System.Windows.Forms.Label()
        Me.LblSelect = New System.Windows.Forms.Label()
        Me.DGVCustomer = New System.Windows.Forms.DataGridView()
        Me.TabFiltri = New System.Windows.Forms.TabPage()
        Me.LblAlertFiltri = New System.Windows.Forms.Label()
        Me.LblSelectFilter = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CmbFiltriSpeciali = New System.Windows.Forms.ComboBox()
        Me.DGVFiltriSpeciali = New System.Windows.Forms.DataGridView()
        Me.TabPageElenco = New System.Windows.Forms.TabPage()
        Me.LblWarningMail = New System.Windows.Forms.Label()
        Me.DGVAppoMailForGroup = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtMailLibero = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtNomeLibero = New System.Windows.Forms.TextBox()
        Me.DGVSelectedMail = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BtnAddMail = New System.Windows.Forms.Button()
        Me.BtnCreateNewGroup = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LblLoadInProgress = New System.Windows.Forms.Label()
        Me.PanelSelectCustomer = New System.Windows.Forms.Panel()
        Me.LblLoadDefaultParameters = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PBSelezDestinatari = New System.Windows.Forms.PictureBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.PanelWriteMail = New System.Windows.Forms.Panel()
        Me.CmbListNews = New System.Windows.Forms.ComboBox()
        Me.LblListNews = New System.Windows.Forms.Label()
        Me.BtnReloadTemplate = New System.Windows.Forms.Button()
        Me.PanelImpostazioni = New System.Windows.Forms.Panel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TxtUser = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LstBoxMailGroup = New System.Windows.Forms.CheckedListBox()
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.RTBPreview = New System.Windows.Forms.RichTextBox()
        Me.BtnSignIn = New System.Windows.Forms.Button()
        Me.LblToken = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.BtnPreviewTemplate = New System.Windows.Forms.Button()
        Me.BtnUpdatePreview = New System.Windows.Forms.Button()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.PanelSendMail = New System.Windows.Forms.Panel()
        Me.BtnParametriLite = New System.Windows.Forms.Button()
        Me.WBLinkFacebook = New System.Windows.Forms.WebBrowser()
        Me.GroupBoxResultInvio = New System.Windows.Forms.GroupBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.LinkDetail = New System.Windows.Forms.LinkLabel()
        Me.PictureKO = New System.Windows.Forms.PictureBox()
        Me.LblPassaggio4 = New System.Windows.Forms.Label()
        Me.LblPassaggio3 = New System.Windows.Forms.Label()
        Me.LblPassaggio1 = New System.Windows.Forms.Label()
        Me.LblPassaggio2 = New System.Windows.Forms.Label()
        Me.PictureOK = New System.Windows.Forms.PictureBox()
        Me.LblNomeTemplate = New System.Windows.Forms.Label()
        Me.LblNumeroMailDestinazione = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.LblNumeroDestinatari = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.BtnSendMail = New System.Windows.Forms.Button()
        Me.TxtSubjectMail = New System.Windows.Forms.TextBox()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.BtnShareLink = New System.Windows.Forms.Button()
        Me.TxtPublicLink = New System.Windows.Forms.TextBox()
        Me.LblPublicLink = New System.Windows.Forms.Label()
        Me.PanelMenu = New System.Windows.Forms.Panel()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.BtnMenuConsole = New System.Windows.Forms.Button()
        Me.BtnMenuClose = New System.Windows.Forms.Button()
        Me.BtnMenuSendMail = New System.Windows.Forms.Button()
        Me.BtnAccessoMailUP = New System.Windows.Forms.Button()
        Me.BtnImpostazioni = New System.Windows.Forms.Button()
        Me.BtnMenuSelectCustomer = New System.Windows.Forms.Button()
        Me.BtnMenuWriteMail = New System.Windows.Forms.Button()
        CType(Me.DGVCustomFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabClienti.SuspendLayout()
        CType(Me.DGVCustomer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabFiltri.SuspendLayout()
        CType(Me.DGVFiltriSpeciali, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageElenco.SuspendLayout()
        CType(Me.DGVAppoMailForGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGVSelectedMail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelSelectCustomer.SuspendLayout()
        CType(Me.PBSelezDestinatari, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelWriteMail.SuspendLayout()
        Me.PanelImpostazioni.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelSendMail.SuspendLayout()
        Me.GroupBoxResultInvio.SuspendLayout()
        CType(Me.PictureKO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureOK, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'WBPreview
        '
        Me.WBPreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WBPreview.Location = New System.Drawing.Point(76, 271)
        Me.WBPreview.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WBPreview.Name = "WBPreview"
        Me.WBPreview.Size = New System.Drawing.Size(1099, 419)
        Me.WBPreview.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Location = New System.Drawing.Point(79, 143)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(135, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Campi personalizzabili"
        '
        'CmbTemplate
        '
        Me.CmbTemplate.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbTemplate.FormattingEnabled = True
        Me.CmbTemplate.Location = New System.Drawing.Point(219, 113)
        Me.CmbTemplate.Name = "CmbTemplate"
        Me.CmbTemplate.Size = New System.Drawing.Size(495, 22)
        Me.CmbTemplate.TabIndex = 7
        '
        'BtnEmailTemplate
        '
        Me.BtnEmailTemplate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnEmailTemplate.Location = New System.Drawing.Point(12, 185)
        Me.BtnEmailTemplate.Name = "BtnEmailTemplate"
        Me.BtnEmailTemplate.Size = New System.Drawing.Size(150, 21)
        Me.BtnEmailTemplate.TabIndex = 6
        Me.BtnEmailTemplate.Text = "Carica Template"
        Me.BtnEmailTemplate.UseVisualStyleBackColor = True
        Me.BtnEmailTemplate.Visible = False
        '
        'BtnLoadCustomField
        '
        Me.BtnLoadCustomField.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnLoadCustomField.Location = New System.Drawing.Point(12, 212)
        Me.BtnLoadCustomField.Name = "BtnLoadCustomField"
        Me.BtnLoadCustomField.Size = New System.Drawing.Size(150, 24)
        Me.BtnLoadCustomField.TabIndex = 14
        Me.BtnLoadCustomField.Text = "Carica Campi"
        Me.BtnLoadCustomField.UseVisualStyleBackColor = True
        Me.BtnLoadCustomField.Visible = False
        '
        'CmbGroups
        '
        Me.CmbGroups.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbGroups.FormattingEnabled = True
        Me.CmbGroups.Location = New System.Drawing.Point(12, 159)
        Me.CmbGroups.Name = "CmbGroups"
        Me.CmbGroups.Size = New System.Drawing.Size(161, 21)
        Me.CmbGroups.TabIndex = 25
        Me.CmbGroups.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(13, 143)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(137, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Gruppi Destinatari (...)"
        Me.Label7.Visible = False
        '
        'DGVCustomFields
        '
        Me.DGVCustomFields.AllowUserToAddRows = False
        Me.DGVCustomFields.AllowUserToDeleteRows = False
        Me.DGVCustomFields.BackgroundColor = System.Drawing.Color.White
        Me.DGVCustomFields.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVCustomFields.Location = New System.Drawing.Point(220, 141)
        Me.DGVCustomFields.Name = "DGVCustomFields"
        Me.DGVCustomFields.Size = New System.Drawing.Size(494, 121)
        Me.DGVCustomFields.TabIndex = 28
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabClienti)
        Me.TabControl1.Controls.Add(Me.TabFiltri)
        Me.TabControl1.Controls.Add(Me.TabPageElenco)
        Me.TabControl1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.ItemSize = New System.Drawing.Size(110, 30)
        Me.TabControl1.Location = New System.Drawing.Point(80, 84)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1115, 603)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 31
        '
        'TabClienti
        '
        Me.TabClienti.Controls.Add(Me.LblAlert)
        Me.TabClienti.Controls.Add(Me.LblSelect)
        Me.TabClienti.Controls.Add(Me.DGVCustomer)
        Me.TabClienti.Location = New System.Drawing.Point(4, 34)
        Me.TabClienti.Margin = New System.Windows.Forms.Padding(5)
        Me.TabClienti.Name = "TabClienti"
        Me.TabClienti.Padding = New System.Windows.Forms.Padding(5)
        Me.TabClienti.Size = New System.Drawing.Size(1107, 565)
        Me.TabClienti.TabIndex = 0
        Me.TabClienti.Text = "Anagrafiche"
        Me.TabClienti.UseVisualStyleBackColor = True
        '
        'LblAlert
        '
        Me.LblAlert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblAlert.AutoSize = True
        Me.LblAlert.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAlert.ForeColor = System.Drawing.Color.Red
        Me.LblAlert.Location = New System.Drawing.Point(5, 540)
        Me.LblAlert.Name = "LblAlert"
        Me.LblAlert.Size = New System.Drawing.Size(20, 18)
        Me.LblAlert.TabIndex = 31
        Me.LblAlert.Text = "!!"
        Me.LblAlert.Visible = False
        '
        'LblSelect
        '
        Me.LblSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblSelect.AutoSize = True
        Me.LblSelect.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSelect.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblSelect.Location = New System.Drawing.Point(27, 543)
        Me.LblSelect.Name = "LblSelect"
        Me.LblSelect.Size = New System.Drawing.Size(77, 13)
        Me.LblSelect.TabIndex = 30
        Me.LblSelect.Text = "Selezionati: "
        '
        'DGVCustomer
        '
        Me.DGVCustomer.BackgroundColor = System.Drawing.Color.White
        Me.DGVCustomer.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVCustomer.Location = New System.Drawing.Point(26, 25)
        Me.DGVCustomer.Name = "DGVCustomer"
        Me.DGVCustomer.Size = New System.Drawing.Size(764, 374)
        Me.DGVCustomer.TabIndex = 0
        '
        'TabFiltri
        '
        Me.TabFiltri.Controls.Add(Me.LblAlertFiltri)
        Me.TabFiltri.Controls.Add(Me.LblSelectFilter)
        Me.TabFiltri.Controls.Add(Me.Label8)
        Me.TabFiltri.Controls.Add(Me.CmbFiltriSpeciali)
        Me.TabFiltri.Controls.Add(Me.DGVFiltriSpeciali)
        Me.TabFiltri.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabFiltri.Location = New System.Drawing.Point(4, 34)
        Me.TabFiltri.Name = "TabFiltri"
        Me.TabFiltri.Padding = New System.Windows.Forms.Padding(3)
        Me.TabFiltri.Size = New System.Drawing.Size(1107, 565)
        Me.TabFiltri.TabIndex = 1
        Me.TabFiltri.Text = "Filtri Speciali"
        Me.TabFiltri.UseVisualStyleBackColor = True
        '
        'LblAlertFiltri
        '
        Me.LblAlertFiltri.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblAlertFiltri.AutoSize = True
        Me.LblAlertFiltri.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAlertFiltri.ForeColor = System.Drawing.Color.Red
        Me.LblAlertFiltri.Location = New System.Drawing.Point(5, 405)
        Me.LblAlertFiltri.Name = "LblAlertFiltri"
        Me.LblAlertFiltri.Size = New System.Drawing.Size(20, 18)
        Me.LblAlertFiltri.TabIndex = 32
        Me.LblAlertFiltri.Text = "!!"
        Me.LblAlertFiltri.Visible = False
        '
        'LblSelectFilter
        '
        Me.LblSelectFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblSelectFilter.AutoSize = True
        Me.LblSelectFilter.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSelectFilter.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblSelectFilter.Location = New System.Drawing.Point(27, 408)
        Me.LblSelectFilter.Name = "LblSelectFilter"
        Me.LblSelectFilter.Size = New System.Drawing.Size(77, 13)
        Me.LblSelectFilter.TabIndex = 31
        Me.LblSelectFilter.Text = "Selezionati: "
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label8.Location = New System.Drawing.Point(31, 10)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(94, 13)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Seleziona Filtro"
        '
        'CmbFiltriSpeciali
        '
        Me.CmbFiltriSpeciali.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbFiltriSpeciali.FormattingEnabled = True
        Me.CmbFiltriSpeciali.Location = New System.Drawing.Point(26, 26)
        Me.CmbFiltriSpeciali.Name = "CmbFiltriSpeciali"
        Me.CmbFiltriSpeciali.Size = New System.Drawing.Size(420, 21)
        Me.CmbFiltriSpeciali.TabIndex = 26
        '
        'DGVFiltriSpeciali
        '
        Me.DGVFiltriSpeciali.BackgroundColor = System.Drawing.Color.White
        Me.DGVFiltriSpeciali.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVFiltriSpeciali.Location = New System.Drawing.Point(26, 63)
        Me.DGVFiltriSpeciali.Name = "DGVFiltriSpeciali"
        Me.DGVFiltriSpeciali.Size = New System.Drawing.Size(762, 336)
        Me.DGVFiltriSpeciali.TabIndex = 1
        '
        'TabPageElenco
        '
        Me.TabPageElenco.Controls.Add(Me.LblWarningMail)
        Me.TabPageElenco.Controls.Add(Me.DGVAppoMailForGroup)
        Me.TabPageElenco.Controls.Add(Me.Label9)
        Me.TabPageElenco.Controls.Add(Me.TxtMailLibero)
        Me.TabPageElenco.Controls.Add(Me.Label1)
        Me.TabPageElenco.Controls.Add(Me.TxtNomeLibero)
        Me.TabPageElenco.Controls.Add(Me.DGVSelectedMail)
        Me.TabPageElenco.Controls.Add(Me.BtnAddMail)
        Me.TabPageElenco.Location = New System.Drawing.Point(4, 34)
        Me.TabPageElenco.Name = "TabPageElenco"
        Me.TabPageElenco.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageElenco.Size = New System.Drawing.Size(1107, 565)
        Me.TabPageElenco.TabIndex = 2
        Me.TabPageElenco.Text = "Invio libero"
        Me.TabPageElenco.UseVisualStyleBackColor = True
        '
        'LblWarningMail
        '
        Me.LblWarningMail.AutoSize = True
        Me.LblWarningMail.BackColor = System.Drawing.Color.White
        Me.LblWarningMail.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblWarningMail.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LblWarningMail.Location = New System.Drawing.Point(132, 58)
        Me.LblWarningMail.Name = "LblWarningMail"
        Me.LblWarningMail.Size = New System.Drawing.Size(20, 18)
        Me.LblWarningMail.TabIndex = 42
        Me.LblWarningMail.Text = "!!"
        Me.LblWarningMail.Visible = False
        '
        'DGVAppoMailForGroup
        '
        Me.DGVAppoMailForGroup.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVAppoMailForGroup.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2})
        Me.DGVAppoMailForGroup.Location = New System.Drawing.Point(373, 6)
        Me.DGVAppoMailForGroup.Name = "DGVAppoMailForGroup"
        Me.DGVAppoMailForGroup.Size = New System.Drawing.Size(436, 28)
        Me.DGVAppoMailForGroup.TabIndex = 41
        Me.DGVAppoMailForGroup.Visible = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Column1"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Column2"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label9.Location = New System.Drawing.Point(42, 62)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(82, 13)
        Me.Label9.TabIndex = 38
        Me.Label9.Text = "Indirizzo Mail"
        '
        'TxtMailLibero
        '
        Me.TxtMailLibero.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMailLibero.Location = New System.Drawing.Point(34, 78)
        Me.TxtMailLibero.Name = "TxtMailLibero"
        Me.TxtMailLibero.Size = New System.Drawing.Size(436, 21)
        Me.TxtMailLibero.TabIndex = 39
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Location = New System.Drawing.Point(42, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Nome"
        '
        'TxtNomeLibero
        '
        Me.TxtNomeLibero.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNomeLibero.Location = New System.Drawing.Point(34, 35)
        Me.TxtNomeLibero.Name = "TxtNomeLibero"
        Me.TxtNomeLibero.Size = New System.Drawing.Size(436, 21)
        Me.TxtNomeLibero.TabIndex = 37
        '
        'DGVSelectedMail
        '
        Me.DGVSelectedMail.BackgroundColor = System.Drawing.Color.White
        Me.DGVSelectedMail.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVSelectedMail.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        Me.DGVSelectedMail.Location = New System.Drawing.Point(26, 111)
        Me.DGVSelectedMail.Name = "DGVSelectedMail"
        Me.DGVSelectedMail.Size = New System.Drawing.Size(766, 306)
        Me.DGVSelectedMail.TabIndex = 2
        '
        'Column1
        '
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        '
        'Column2
        '
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        '
        'BtnAddMail
        '
        Me.BtnAddMail.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddMail.Image = CType(resources.GetObject("BtnAddMail.Image"), System.Drawing.Image)
        Me.BtnAddMail.Location = New System.Drawing.Point(485, 43)
        Me.BtnAddMail.Name = "BtnAddMail"
        Me.BtnAddMail.Size = New System.Drawing.Size(51, 50)
        Me.BtnAddMail.TabIndex = 40
        Me.BtnAddMail.UseVisualStyleBackColor = True
        '
        'BtnCreateNewGroup
        '
        Me.BtnCreateNewGroup.Font = New System.Drawing.Font("Verdana", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCreateNewGroup.Location = New System.Drawing.Point(730, 215)
        Me.BtnCreateNewGroup.Name = "BtnCreateNewGroup"
        Me.BtnCreateNewGroup.Size = New System.Drawing.Size(143, 21)
        Me.BtnCreateNewGroup.TabIndex = 36
        Me.BtnCreateNewGroup.Text = "Creazione nuovo gruppo"
        Me.BtnCreateNewGroup.UseVisualStyleBackColor = True
        Me.BtnCreateNewGroup.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label10.Location = New System.Drawing.Point(77, 116)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(100, 13)
        Me.Label10.TabIndex = 37
        Me.Label10.Text = "Elenco Template"
        '
        'LblLoadInProgress
        '
        Me.LblLoadInProgress.AutoSize = True
        Me.LblLoadInProgress.Font = New System.Drawing.Font("Verdana", 14.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLoadInProgress.ForeColor = System.Drawing.Color.DarkBlue
        Me.LblLoadInProgress.Location = New System.Drawing.Point(235, 313)
        Me.LblLoadInProgress.Name = "LblLoadInProgress"
        Me.LblLoadInProgress.Size = New System.Drawing.Size(402, 23)
        Me.LblLoadInProgress.TabIndex = 38
        Me.LblLoadInProgress.Text = "Caricamento in corso.... Attendere..."
        Me.LblLoadInProgress.Visible = False
        '
        'PanelSelectCustomer
        '
        Me.PanelSelectCustomer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSelectCustomer.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.PanelSelectCustomer.Controls.Add(Me.LblLoadDefaultParameters)
        Me.PanelSelectCustomer.Controls.Add(Me.Label6)
        Me.PanelSelectCustomer.Controls.Add(Me.PBSelezDestinatari)
        Me.PanelSelectCustomer.Controls.Add(Me.TabControl1)
        Me.PanelSelectCustomer.Controls.Add(Me.ShapeContainer1)
        Me.PanelSelectCustomer.Location = New System.Drawing.Point(203, 3)
        Me.PanelSelectCustomer.Name = "PanelSelectCustomer"
        Me.PanelSelectCustomer.Size = New System.Drawing.Size(1235, 752)
        Me.PanelSelectCustomer.TabIndex = 31
        '
        'LblLoadDefaultParameters
        '
        Me.LblLoadDefaultParameters.AutoSize = True
        Me.LblLoadDefaultParameters.BackColor = System.Drawing.Color.Transparent
        Me.LblLoadDefaultParameters.Font = New System.Drawing.Font("Verdana", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLoadDefaultParameters.ForeColor = System.Drawing.Color.Firebrick
        Me.LblLoadDefaultParameters.Location = New System.Drawing.Point(428, 29)
        Me.LblLoadDefaultParameters.Name = "LblLoadDefaultParameters"
        Me.LblLoadDefaultParameters.Size = New System.Drawing.Size(492, 18)
        Me.LblLoadDefaultParameters.TabIndex = 35
        Me.LblLoadDefaultParameters.Text = "Caricamento impostazioni dal Server Remoto in corso..."
        Me.LblLoadDefaultParameters.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Location = New System.Drawing.Point(77, 29)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(165, 18)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Seleziona Destinatari"
        '
        'PBSelezDestinatari
        '
        Me.PBSelezDestinatari.Image = CType(resources.GetObject("PBSelezDestinatari.Image"), System.Drawing.Image)
        Me.PBSelezDestinatari.Location = New System.Drawing.Point(12, 12)
        Me.PBSelezDestinatari.Name = "PBSelezDestinatari"
        Me.PBSelezDestinatari.Size = New System.Drawing.Size(62, 61)
        Me.PBSelezDestinatari.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PBSelezDestinatari.TabIndex = 32
        Me.PBSelezDestinatari.TabStop = False
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(1235, 752)
        Me.ShapeContainer1.TabIndex = 34
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        Me.LineShape1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineShape1.BorderColor = System.Drawing.Color.SteelBlue
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 1211
        Me.LineShape1.X2 = 79
        Me.LineShape1.Y1 = 54
        Me.LineShape1.Y2 = 54
        '
        'PanelWriteMail
        '
        Me.PanelWriteMail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelWriteMail.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.PanelWriteMail.Controls.Add(Me.CmbListNews)
        Me.PanelWriteMail.Controls.Add(Me.LblListNews)
        Me.PanelWriteMail.Controls.Add(Me.BtnReloadTemplate)
        Me.PanelWriteMail.Controls.Add(Me.PanelImpostazioni)
        Me.PanelWriteMail.Controls.Add(Me.Label12)
        Me.PanelWriteMail.Controls.Add(Me.Label11)
        Me.PanelWriteMail.Controls.Add(Me.PictureBox1)
        Me.PanelWriteMail.Controls.Add(Me.DGVCustomFields)
        Me.PanelWriteMail.Controls.Add(Me.WBPreview)
        Me.PanelWriteMail.Controls.Add(Me.Label4)
        Me.PanelWriteMail.Controls.Add(Me.BtnCreateNewGroup)
        Me.PanelWriteMail.Controls.Add(Me.CmbTemplate)
        Me.PanelWriteMail.Controls.Add(Me.Label10)
        Me.PanelWriteMail.Controls.Add(Me.BtnEmailTemplate)
        Me.PanelWriteMail.Controls.Add(Me.BtnPreviewTemplate)
        Me.PanelWriteMail.Controls.Add(Me.BtnUpdatePreview)
        Me.PanelWriteMail.Controls.Add(Me.BtnLoadCustomField)
        Me.PanelWriteMail.Controls.Add(Me.CmbGroups)
        Me.PanelWriteMail.Controls.Add(Me.Label7)
        Me.PanelWriteMail.Controls.Add(Me.ShapeContainer2)
        Me.PanelWriteMail.Controls.Add(Me.LblLoadInProgress)
        Me.PanelWriteMail.Location = New System.Drawing.Point(203, 0)
        Me.PanelWriteMail.Name = "PanelWriteMail"
        Me.PanelWriteMail.Size = New System.Drawing.Size(1212, 752)
        Me.PanelWriteMail.TabIndex = 40
        Me.PanelWriteMail.Visible = False
        '
        'CmbListNews
        '
        Me.CmbListNews.BackColor = System.Drawing.Color.AliceBlue
        Me.CmbListNews.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbListNews.FormattingEnabled = True
        Me.CmbListNews.Location = New System.Drawing.Point(219, 72)
        Me.CmbListNews.Name = "CmbListNews"
        Me.CmbListNews.Size = New System.Drawing.Size(495, 22)
        Me.CmbListNews.TabIndex = 45
        '
        'LblListNews
        '
        Me.LblListNews.AutoSize = True
        Me.LblListNews.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblListNews.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblListNews.Location = New System.Drawing.Point(41, 76)
        Me.LblListNews.Name = "LblListNews"
        Me.LblListNews.Size = New System.Drawing.Size(172, 13)
        Me.LblListNews.TabIndex = 44
        Me.LblListNews.Text = "Seleziona Lista di Origine"
        '
        'BtnReloadTemplate
        '
        Me.BtnReloadTemplate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnReloadTemplate.ForeColor = System.Drawing.Color.DarkBlue
        Me.BtnReloadTemplate.Image = CType(resources.GetObject("BtnReloadTemplate.Image"), System.Drawing.Image)
        Me.BtnReloadTemplate.Location = New System.Drawing.Point(837, 103)
        Me.BtnReloadTemplate.Name = "BtnReloadTemplate"
        Me.BtnReloadTemplate.Size = New System.Drawing.Size(39, 39)
        Me.BtnReloadTemplate.TabIndex = 43
        Me.BtnReloadTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnReloadTemplate.UseVisualStyleBackColor = True
        '
        'PanelImpostazioni
        '
        Me.PanelImpostazioni.Controls.Add(Me.TextBox1)
        Me.PanelImpostazioni.Controls.Add(Me.TxtUser)
        Me.PanelImpostazioni.Controls.Add(Me.Label2)
        Me.PanelImpostazioni.Controls.Add(Me.Label3)
        Me.PanelImpostazioni.Controls.Add(Me.LstBoxMailGroup)
        Me.PanelImpostazioni.Controls.Add(Me.TxtPassword)
        Me.PanelImpostazioni.Controls.Add(Me.RTBPreview)
        Me.PanelImpostazioni.Controls.Add(Me.BtnSignIn)
        Me.PanelImpostazioni.Controls.Add(Me.LblToken)
        Me.PanelImpostazioni.Location = New System.Drawing.Point(733, 392)
        Me.PanelImpostazioni.Name = "PanelImpostazioni"
        Me.PanelImpostazioni.Size = New System.Drawing.Size(197, 222)
        Me.PanelImpostazioni.TabIndex = 42
        Me.PanelImpostazioni.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(53, 76)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(141, 20)
        Me.TextBox1.TabIndex = 32
        Me.TextBox1.Text = "<ACCOUNT_PLACEHOLDER>"
        '
        'TxtUser
        '
        Me.TxtUser.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtUser.Location = New System.Drawing.Point(53, 25)
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Size = New System.Drawing.Size(141, 21)
        Me.TxtUser.TabIndex = 2
        Me.TxtUser.Text = "<USERNAME_PLACEHOLDER>"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "User"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 49)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Psw"
        '
        'LstBoxMailGroup
        '
        Me.LstBoxMailGroup.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LstBoxMailGroup.FormattingEnabled = True
        Me.LstBoxMailGroup.Location = New System.Drawing.Point(17, 102)
        Me.LstBoxMailGroup.Name = "LstBoxMailGroup"
        Me.LstBoxMailGroup.Size = New System.Drawing.Size(180, 84)
        Me.LstBoxMailGroup.TabIndex = 24
        '
        'TxtPassword
        '
        Me.TxtPassword.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPassword.Location = New System.Drawing.Point(53, 49)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.Size = New System.Drawing.Size(141, 21)
        Me.TxtPassword.TabIndex = 4
        Me.TxtPassword.Text = "<PASSWORD_PLACEHOLDER>"
        '
        'RTBPreview
        '
        Me.RTBPreview.BackColor = System.Drawing.Color.WhiteSmoke
        Me.RTBPreview.Location = New System.Drawing.Point(17, 185)
        Me.RTBPreview.Name = "RTBPreview"
        Me.RTBPreview.Size = New System.Drawing.Size(211, 28)
        Me.RTBPreview.TabIndex = 19
        Me.RTBPreview.Text = ""
        '
        'BtnSignIn
        '
        Me.BtnSignIn.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSignIn.Location = New System.Drawing.Point(200, 48)
        Me.BtnSignIn.Name = "BtnSignIn"
        Me.BtnSignIn.Size = New System.Drawing.Size(32, 21)
        Me.BtnSignIn.TabIndex = 5
        Me.BtnSignIn.Text = "Go"
        Me.BtnSignIn.UseVisualStyleBackColor = True
        '
        'LblToken
        '
        Me.LblToken.AutoSize = True
        Me.LblToken.Font = New System.Drawing.Font("Verdana", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblToken.Location = New System.Drawing.Point(15, 5)
        Me.LblToken.Name = "LblToken"
        Me.LblToken.Size = New System.Drawing.Size(36, 10)
        Me.LblToken.TabIndex = 9
        Me.LblToken.Text = "Token: "
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label12.Location = New System.Drawing.Point(79, 255)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(122, 13)
        Me.Label12.TabIndex = 42
        Me.Label12.Text = "Anteprima Template"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label11.Location = New System.Drawing.Point(77, 29)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(108, 18)
        Me.Label11.TabIndex = 40
        Me.Label11.Text = "Componi Mail"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(62, 61)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 39
        Me.PictureBox1.TabStop = False
        '
        'BtnPreviewTemplate
        '
        Me.BtnPreviewTemplate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnPreviewTemplate.ForeColor = System.Drawing.Color.DarkBlue
        Me.BtnPreviewTemplate.Image = CType(resources.GetObject("BtnPreviewTemplate.Image"), System.Drawing.Image)
        Me.BtnPreviewTemplate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnPreviewTemplate.Location = New System.Drawing.Point(729, 103)
        Me.BtnPreviewTemplate.Name = "BtnPreviewTemplate"
        Me.BtnPreviewTemplate.Size = New System.Drawing.Size(105, 39)
        Me.BtnPreviewTemplate.TabIndex = 10
        Me.BtnPreviewTemplate.Text = "Carica Template"
        Me.BtnPreviewTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnPreviewTemplate.UseVisualStyleBackColor = True
        '
        'BtnUpdatePreview
        '
        Me.BtnUpdatePreview.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnUpdatePreview.ForeColor = System.Drawing.Color.DarkBlue
        Me.BtnUpdatePreview.Image = CType(resources.GetObject("BtnUpdatePreview.Image"), System.Drawing.Image)
        Me.BtnUpdatePreview.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnUpdatePreview.Location = New System.Drawing.Point(730, 146)
        Me.BtnUpdatePreview.Name = "BtnUpdatePreview"
        Me.BtnUpdatePreview.Size = New System.Drawing.Size(105, 39)
        Me.BtnUpdatePreview.TabIndex = 11
        Me.BtnUpdatePreview.Text = "Aggiorna Anteprima"
        Me.BtnUpdatePreview.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnUpdatePreview.UseVisualStyleBackColor = True
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2})
        Me.ShapeContainer2.Size = New System.Drawing.Size(1212, 752)
        Me.ShapeContainer2.TabIndex = 41
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape2
        '
        Me.LineShape2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineShape2.BorderColor = System.Drawing.Color.SteelBlue
        Me.LineShape2.Name = "LineShape2"
        Me.LineShape2.X1 = 1205
        Me.LineShape2.X2 = 79
        Me.LineShape2.Y1 = 54
        Me.LineShape2.Y2 = 54
        '
        'PanelSendMail
        '
        Me.PanelSendMail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSendMail.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.PanelSendMail.Controls.Add(Me.BtnParametriLite)
        Me.PanelSendMail.Controls.Add(Me.WBLinkFacebook)
        Me.PanelSendMail.Controls.Add(Me.GroupBoxResultInvio)
        Me.PanelSendMail.Controls.Add(Me.LblNomeTemplate)
        Me.PanelSendMail.Controls.Add(Me.LblNumeroMailDestinazione)
        Me.PanelSendMail.Controls.Add(Me.Label23)
        Me.PanelSendMail.Controls.Add(Me.Label18)
        Me.PanelSendMail.Controls.Add(Me.LblNumeroDestinatari)
        Me.PanelSendMail.Controls.Add(Me.Panel2)
        Me.PanelSendMail.Controls.Add(Me.Label17)
        Me.PanelSendMail.Controls.Add(Me.PictureBox2)
        Me.PanelSendMail.Controls.Add(Me.Label19)
        Me.PanelSendMail.Controls.Add(Me.Label20)
        Me.PanelSendMail.Controls.Add(Me.BtnSendMail)
        Me.PanelSendMail.Controls.Add(Me.TxtSubjectMail)
        Me.PanelSendMail.Controls.Add(Me.ShapeContainer3)
        Me.PanelSendMail.Controls.Add(Me.BtnShareLink)
        Me.PanelSendMail.Controls.Add(Me.TxtPublicLink)
        Me.PanelSendMail.Controls.Add(Me.LblPublicLink)
        Me.PanelSendMail.Location = New System.Drawing.Point(206, 6)
        Me.PanelSendMail.Name = "PanelSendMail"
        Me.PanelSendMail.Size = New System.Drawing.Size(1232, 752)
        Me.PanelSendMail.TabIndex = 41
        Me.PanelSendMail.Visible = False
        '
        'BtnParametriLite
        '
        Me.BtnParametriLite.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnParametriLite.Location = New System.Drawing.Point(14, 225)
        Me.BtnParametriLite.Name = "BtnParametriLite"
        Me.BtnParametriLite.Size = New System.Drawing.Size(133, 43)
        Me.BtnParametriLite.TabIndex = 65
        Me.BtnParametriLite.Text = "Configurazione Lite"
        Me.BtnParametriLite.UseVisualStyleBackColor = True
        Me.BtnParametriLite.Visible = False
        '
        'WBLinkFacebook
        '
        Me.WBLinkFacebook.Location = New System.Drawing.Point(3, 354)
        Me.WBLinkFacebook.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WBLinkFacebook.Name = "WBLinkFacebook"
        Me.WBLinkFacebook.Size = New System.Drawing.Size(227, 334)
        Me.WBLinkFacebook.TabIndex = 63
        Me.WBLinkFacebook.Visible = False
        '
        'GroupBoxResultInvio
        '
        Me.GroupBoxResultInvio.Controls.Add(Me.Button2)
        Me.GroupBoxResultInvio.Controls.Add(Me.Button3)
        Me.GroupBoxResultInvio.Controls.Add(Me.LinkDetail)
        Me.GroupBoxResultInvio.Controls.Add(Me.PictureKO)
        Me.GroupBoxResultInvio.Controls.Add(Me.LblPassaggio4)
        Me.GroupBoxResultInvio.Controls.Add(Me.LblPassaggio3)
        Me.GroupBoxResultInvio.Controls.Add(Me.LblPassaggio1)
        Me.GroupBoxResultInvio.Controls.Add(Me.LblPassaggio2)
        Me.GroupBoxResultInvio.Controls.Add(Me.PictureOK)
        Me.GroupBoxResultInvio.Location = New System.Drawing.Point(236, 417)
        Me.GroupBoxResultInvio.Name = "GroupBoxResultInvio"
        Me.GroupBoxResultInvio.Size = New System.Drawing.Size(535, 187)
        Me.GroupBoxResultInvio.TabIndex = 49
        Me.GroupBoxResultInvio.TabStop = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(447, 84)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 61
        Me.Button2.Text = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Button3.Location = New System.Drawing.Point(520, 160)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(15, 21)
        Me.Button3.TabIndex = 60
        Me.Button3.Text = "!"
        Me.Button3.UseVisualStyleBackColor = False
        Me.Button3.Visible = False
        '
        'LinkDetail
        '
        Me.LinkDetail.AutoSize = True
        Me.LinkDetail.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkDetail.Location = New System.Drawing.Point(345, 28)
        Me.LinkDetail.Name = "LinkDetail"
        Me.LinkDetail.Size = New System.Drawing.Size(64, 14)
        Me.LinkDetail.TabIndex = 57
        Me.LinkDetail.TabStop = True
        Me.LinkDetail.Text = "Dettaglio"
        Me.LinkDetail.Visible = False
        '
        'PictureKO
        '
        Me.PictureKO.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.PictureKO.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureKO.Image = CType(resources.GetObject("PictureKO.Image"), System.Drawing.Image)
        Me.PictureKO.Location = New System.Drawing.Point(309, 23)
        Me.PictureKO.Name = "PictureKO"
        Me.PictureKO.Size = New System.Drawing.Size(30, 30)
        Me.PictureKO.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureKO.TabIndex = 55
        Me.PictureKO.TabStop = False
        Me.PictureKO.Visible = False
        Me.PictureKO.WaitOnLoad = True
        '
        'LblPassaggio4
        '
        Me.LblPassaggio4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblPassaggio4.AutoSize = True
        Me.LblPassaggio4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPassaggio4.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblPassaggio4.Location = New System.Drawing.Point(23, 142)
        Me.LblPassaggio4.Name = "LblPassaggio4"
        Me.LblPassaggio4.Size = New System.Drawing.Size(134, 16)
        Me.LblPassaggio4.TabIndex = 53
        Me.LblPassaggio4.Tag = "4"
        Me.LblPassaggio4.Text = "Invio Mail al Server"
        '
        'LblPassaggio3
        '
        Me.LblPassaggio3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblPassaggio3.AutoSize = True
        Me.LblPassaggio3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPassaggio3.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblPassaggio3.Location = New System.Drawing.Point(23, 104)
        Me.LblPassaggio3.Name = "LblPassaggio3"
        Me.LblPassaggio3.Size = New System.Drawing.Size(149, 16)
        Me.LblPassaggio3.TabIndex = 52
        Me.LblPassaggio3.Tag = "3"
        Me.LblPassaggio3.Text = "Creazione Mailing List"
        '
        'LblPassaggio1
        '
        Me.LblPassaggio1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblPassaggio1.AutoSize = True
        Me.LblPassaggio1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPassaggio1.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblPassaggio1.Location = New System.Drawing.Point(23, 28)
        Me.LblPassaggio1.Name = "LblPassaggio1"
        Me.LblPassaggio1.Size = New System.Drawing.Size(160, 16)
        Me.LblPassaggio1.TabIndex = 51
        Me.LblPassaggio1.Tag = "1"
        Me.LblPassaggio1.Text = "Estrazione Indirizzi Mail"
        '
        'LblPassaggio2
        '
        Me.LblPassaggio2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblPassaggio2.AutoSize = True
        Me.LblPassaggio2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPassaggio2.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblPassaggio2.Location = New System.Drawing.Point(23, 66)
        Me.LblPassaggio2.Name = "LblPassaggio2"
        Me.LblPassaggio2.Size = New System.Drawing.Size(233, 16)
        Me.LblPassaggio2.TabIndex = 45
        Me.LblPassaggio2.Tag = "2"
        Me.LblPassaggio2.Text = "Creazione nuova Mail da Template"
        '
        'PictureOK
        '
        Me.PictureOK.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.PictureOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureOK.Image = CType(resources.GetObject("PictureOK.Image"), System.Drawing.Image)
        Me.PictureOK.Location = New System.Drawing.Point(273, 23)
        Me.PictureOK.Name = "PictureOK"
        Me.PictureOK.Size = New System.Drawing.Size(30, 30)
        Me.PictureOK.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureOK.TabIndex = 54
        Me.PictureOK.TabStop = False
        Me.PictureOK.Visible = False
        Me.PictureOK.WaitOnLoad = True
        '
        'LblNomeTemplate
        '
        Me.LblNomeTemplate.AutoSize = True
        Me.LblNomeTemplate.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNomeTemplate.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblNomeTemplate.Location = New System.Drawing.Point(403, 201)
        Me.LblNomeTemplate.Name = "LblNomeTemplate"
        Me.LblNomeTemplate.Size = New System.Drawing.Size(23, 16)
        Me.LblNomeTemplate.TabIndex = 48
        Me.LblNomeTemplate.Text = "..."
        Me.LblNomeTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblNumeroMailDestinazione
        '
        Me.LblNumeroMailDestinazione.AutoSize = True
        Me.LblNumeroMailDestinazione.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNumeroMailDestinazione.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblNumeroMailDestinazione.Location = New System.Drawing.Point(403, 176)
        Me.LblNumeroMailDestinazione.Name = "LblNumeroMailDestinazione"
        Me.LblNumeroMailDestinazione.Size = New System.Drawing.Size(17, 16)
        Me.LblNumeroMailDestinazione.TabIndex = 47
        Me.LblNumeroMailDestinazione.Text = "0"
        Me.LblNumeroMailDestinazione.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label23.Location = New System.Drawing.Point(236, 201)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(115, 16)
        Me.Label23.TabIndex = 46
        Me.Label23.Text = "Nome Template:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label18.Location = New System.Drawing.Point(236, 176)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(151, 16)
        Me.Label18.TabIndex = 45
        Me.Label18.Text = "Email di Destinazione:"
        '
        'LblNumeroDestinatari
        '
        Me.LblNumeroDestinatari.AutoSize = True
        Me.LblNumeroDestinatari.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNumeroDestinatari.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblNumeroDestinatari.Location = New System.Drawing.Point(403, 151)
        Me.LblNumeroDestinatari.Name = "LblNumeroDestinatari"
        Me.LblNumeroDestinatari.Size = New System.Drawing.Size(17, 16)
        Me.LblNumeroDestinatari.TabIndex = 44
        Me.LblNumeroDestinatari.Text = "0"
        Me.LblNumeroDestinatari.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TextBox2)
        Me.Panel2.Controls.Add(Me.TextBox3)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Controls.Add(Me.CheckedListBox1)
        Me.Panel2.Controls.Add(Me.TextBox4)
        Me.Panel2.Controls.Add(Me.RichTextBox1)
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.Label15)
        Me.Panel2.Location = New System.Drawing.Point(787, 392)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(197, 222)
        Me.Panel2.TabIndex = 42
        Me.Panel2.Visible = False
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(53, 76)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(141, 20)
        Me.TextBox2.TabIndex = 32
        Me.TextBox2.Text = "<ACCOUNT_PLACEHOLDER>"
        '
        'TextBox3
        '
        Me.TextBox3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.Location = New System.Drawing.Point(53, 25)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(141, 21)
        Me.TextBox3.TabIndex = 2
        Me.TextBox3.Text = "<USERNAME_PLACEHOLDER>"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(14, 25)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(33, 13)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "User"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(14, 49)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(29, 13)
        Me.Label14.TabIndex = 3
        Me.Label14.Text = "Psw"
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckedListBox1.FormattingEnabled = True
        Me.CheckedListBox1.Location = New System.Drawing.Point(17, 102)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(180, 84)
        Me.CheckedListBox1.TabIndex = 24
        '
        'TextBox4
        '
        Me.TextBox4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox4.Location = New System.Drawing.Point(53, 49)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(141, 21)
        Me.TextBox4.TabIndex = 4
        Me.TextBox4.Text = "<PASSWORD_PLACEHOLDER>"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.RichTextBox1.Location = New System.Drawing.Point(17, 185)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(211, 28)
        Me.RichTextBox1.TabIndex = 19
        Me.RichTextBox1.Text = ""
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(200, 48)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(32, 21)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Go"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Verdana", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(15, 5)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(36, 10)
        Me.Label15.TabIndex = 9
        Me.Label15.Text = "Token: "
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label17.Location = New System.Drawing.Point(77, 29)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(81, 18)
        Me.Label17.TabIndex = 40
        Me.Label17.Text = "Invia Mail"
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(62, 61)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox2.TabIndex = 39
        Me.PictureBox2.TabStop = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label19.Location = New System.Drawing.Point(236, 151)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(85, 16)
        Me.Label19.TabIndex = 37
        Me.Label19.Text = "Destinatari:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label20.Location = New System.Drawing.Point(236, 278)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(92, 16)
        Me.Label20.TabIndex = 29
        Me.Label20.Text = "Oggetto Mail"
        '
        'BtnSendMail
        '
        Me.BtnSendMail.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSendMail.ForeColor = System.Drawing.Color.Green
        Me.BtnSendMail.Image = CType(resources.GetObject("BtnSendMail.Image"), System.Drawing.Image)
        Me.BtnSendMail.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSendMail.Location = New System.Drawing.Point(467, 342)
        Me.BtnSendMail.Name = "BtnSendMail"
        Me.BtnSendMail.Size = New System.Drawing.Size(131, 63)
        Me.BtnSendMail.TabIndex = 20
        Me.BtnSendMail.Text = "Invia "
        Me.BtnSendMail.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnSendMail.UseVisualStyleBackColor = True
        '
        'TxtSubjectMail
        '
        Me.TxtSubjectMail.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSubjectMail.Location = New System.Drawing.Point(239, 297)
        Me.TxtSubjectMail.Name = "TxtSubjectMail"
        Me.TxtSubjectMail.Size = New System.Drawing.Size(539, 23)
        Me.TxtSubjectMail.TabIndex = 27
        '
        'ShapeContainer3
        '
        Me.ShapeContainer3.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer3.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3, Me.LineShape4})
        Me.ShapeContainer3.Size = New System.Drawing.Size(1232, 752)
        Me.ShapeContainer3.TabIndex = 41
        Me.ShapeContainer3.TabStop = False
        '
        'LineShape3
        '
        Me.LineShape3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LineShape3.BorderColor = System.Drawing.Color.SteelBlue
        Me.LineShape3.Name = "LineShape3"
        Me.LineShape3.X1 = 1192
        Me.LineShape3.X2 = 79
        Me.LineShape3.Y1 = 54
        Me.LineShape3.Y2 = 54
        '
        'LineShape4
        '
        Me.LineShape4.BorderColor = System.Drawing.Color.SteelBlue
        Me.LineShape4.Name = "LineShape4"
        Me.LineShape4.X1 = 778
        Me.LineShape4.X2 = 236
        Me.LineShape4.Y1 = 258
        Me.LineShape4.Y2 = 258
        '
        'BtnShareLink
        '
        Me.BtnShareLink.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnShareLink.ForeColor = System.Drawing.Color.SteelBlue
        Me.BtnShareLink.Image = My.Resources.Resources.facebook
        Me.BtnShareLink.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnShareLink.Location = New System.Drawing.Point(467, 663)
        Me.BtnShareLink.Name = "BtnShareLink"
        Me.BtnShareLink.Size = New System.Drawing.Size(131, 63)
        Me.BtnShareLink.TabIndex = 64
        Me.BtnShareLink.Text = "Condividi"
        Me.BtnShareLink.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnShareLink.UseVisualStyleBackColor = True
        '
        'TxtPublicLink
        '
        Me.TxtPublicLink.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPublicLink.Location = New System.Drawing.Point(237, 630)
        Me.TxtPublicLink.Name = "TxtPublicLink"
        Me.TxtPublicLink.Size = New System.Drawing.Size(534, 23)
        Me.TxtPublicLink.TabIndex = 50
        Me.TxtPublicLink.Visible = False
        '
        'LblPublicLink
        '
        Me.LblPublicLink.AutoSize = True
        Me.LblPublicLink.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPublicLink.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblPublicLink.Location = New System.Drawing.Point(239, 613)
        Me.LblPublicLink.Name = "LblPublicLink"
        Me.LblPublicLink.Size = New System.Drawing.Size(194, 16)
        Me.LblPublicLink.TabIndex = 51
        Me.LblPublicLink.Text = "Link pubblico da condividere"
        Me.LblPublicLink.Visible = False
        '
        'PanelMenu
        '
        Me.PanelMenu.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelMenu.BackColor = System.Drawing.Color.Transparent
        Me.PanelMenu.BackgroundImage = CType(resources.GetObject("PanelMenu.BackgroundImage"), System.Drawing.Image)
        Me.PanelMenu.Controls.Add(Me.Button4)
        Me.PanelMenu.Controls.Add(Me.BtnMenuConsole)
        Me.PanelMenu.Controls.Add(Me.BtnMenuClose)
        Me.PanelMenu.Controls.Add(Me.BtnMenuSendMail)
        Me.PanelMenu.Controls.Add(Me.BtnAccessoMailUP)
        Me.PanelMenu.Controls.Add(Me.BtnImpostazioni)
        Me.PanelMenu.Controls.Add(Me.BtnMenuSelectCustomer)
        Me.PanelMenu.Controls.Add(Me.BtnMenuWriteMail)
        Me.PanelMenu.Location = New System.Drawing.Point(0, 0)
        Me.PanelMenu.Name = "PanelMenu"
        Me.PanelMenu.Size = New System.Drawing.Size(200, 885)
        Me.PanelMenu.TabIndex = 39
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(14, 3)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(171, 43)
        Me.Button4.TabIndex = 36
        Me.Button4.Text = "Solo Gruppo Destinatari"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'BtnMenuConsole
        '
        Me.BtnMenuConsole.BackColor = System.Drawing.SystemColors.Control
        Me.BtnMenuConsole.BackgroundImage = CType(resources.GetObject("BtnMenuConsole.BackgroundImage"), System.Drawing.Image)
        Me.BtnMenuConsole.FlatAppearance.BorderSize = 2
        Me.BtnMenuConsole.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMenuConsole.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnMenuConsole.ForeColor = System.Drawing.Color.LightSalmon
        Me.BtnMenuConsole.Image = My.Resources.Resources.settings
        Me.BtnMenuConsole.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnMenuConsole.Location = New System.Drawing.Point(15, 355)
        Me.BtnMenuConsole.Name = "BtnMenuConsole"
        Me.BtnMenuConsole.Size = New System.Drawing.Size(170, 75)
        Me.BtnMenuConsole.TabIndex = 45
        Me.BtnMenuConsole.Text = "Configuraz."
        Me.BtnMenuConsole.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnMenuConsole.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnMenuConsole.UseVisualStyleBackColor = False
        '
        'BtnMenuClose
        '
        Me.BtnMenuClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnMenuClose.BackColor = System.Drawing.Color.Transparent
        Me.BtnMenuClose.FlatAppearance.BorderSize = 2
        Me.BtnMenuClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMenuClose.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnMenuClose.ForeColor = System.Drawing.Color.White
        Me.BtnMenuClose.Image = CType(resources.GetObject("BtnMenuClose.Image"), System.Drawing.Image)
        Me.BtnMenuClose.Location = New System.Drawing.Point(64, 656)
        Me.BtnMenuClose.Name = "BtnMenuClose"
        Me.BtnMenuClose.Size = New System.Drawing.Size(70, 70)
        Me.BtnMenuClose.TabIndex = 44
        Me.BtnMenuClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnMenuClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnMenuClose.UseVisualStyleBackColor = False
        '
        'BtnMenuSendMail
        '
        Me.BtnMenuSendMail.BackColor = System.Drawing.SystemColors.Control
        Me.BtnMenuSendMail.BackgroundImage = CType(resources.GetObject("BtnMenuSendMail.BackgroundImage"), System.Drawing.Image)
        Me.BtnMenuSendMail.FlatAppearance.BorderSize = 2
        Me.BtnMenuSendMail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMenuSendMail.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnMenuSendMail.ForeColor = System.Drawing.Color.White
        Me.BtnMenuSendMail.Image = CType(resources.GetObject("BtnMenuSendMail.Image"), System.Drawing.Image)
        Me.BtnMenuSendMail.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnMenuSendMail.Location = New System.Drawing.Point(15, 256)
        Me.BtnMenuSendMail.Name = "BtnMenuSendMail"
        Me.BtnMenuSendMail.Size = New System.Drawing.Size(170, 75)
        Me.BtnMenuSendMail.TabIndex = 42
        Me.BtnMenuSendMail.Text = "Invia Mail"
        Me.BtnMenuSendMail.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnMenuSendMail.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnMenuSendMail.UseVisualStyleBackColor = False
        '
        'BtnAccessoMailUP
        '
        Me.BtnAccessoMailUP.BackgroundImage = CType(resources.GetObject("BtnAccessoMailUP.BackgroundImage"), System.Drawing.Image)
        Me.BtnAccessoMailUP.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.BtnAccessoMailUP.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAccessoMailUP.ForeColor = System.Drawing.Color.DarkBlue
        Me.BtnAccessoMailUP.Location = New System.Drawing.Point(0, 470)
        Me.BtnAccessoMailUP.Name = "BtnAccessoMailUP"
        Me.BtnAccessoMailUP.Size = New System.Drawing.Size(200, 45)
        Me.BtnAccessoMailUP.TabIndex = 35
        Me.BtnAccessoMailUP.Text = "Nessun Accesso in MailUp configurato."
        Me.BtnAccessoMailUP.UseVisualStyleBackColor = True
        Me.BtnAccessoMailUP.Visible = False
        '
        'BtnImpostazioni
        '
        Me.BtnImpostazioni.BackColor = System.Drawing.Color.LightSkyBlue
        Me.BtnImpostazioni.Location = New System.Drawing.Point(3, 593)
        Me.BtnImpostazioni.Name = "BtnImpostazioni"
        Me.BtnImpostazioni.Size = New System.Drawing.Size(15, 21)
        Me.BtnImpostazioni.TabIndex = 41
        Me.BtnImpostazioni.Text = "!"
        Me.BtnImpostazioni.UseVisualStyleBackColor = False
        Me.BtnImpostazioni.Visible = False
        '
        'BtnMenuSelectCustomer
        '
        Me.BtnMenuSelectCustomer.BackColor = System.Drawing.SystemColors.Control
        Me.BtnMenuSelectCustomer.BackgroundImage = CType(resources.GetObject("BtnMenuSelectCustomer.BackgroundImage"), System.Drawing.Image)
        Me.BtnMenuSelectCustomer.FlatAppearance.BorderSize = 2
        Me.BtnMenuSelectCustomer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMenuSelectCustomer.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnMenuSelectCustomer.ForeColor = System.Drawing.Color.White
        Me.BtnMenuSelectCustomer.Image = CType(resources.GetObject("BtnMenuSelectCustomer.Image"), System.Drawing.Image)
        Me.BtnMenuSelectCustomer.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnMenuSelectCustomer.Location = New System.Drawing.Point(14, 54)
        Me.BtnMenuSelectCustomer.Margin = New System.Windows.Forms.Padding(5)
        Me.BtnMenuSelectCustomer.Name = "BtnMenuSelectCustomer"
        Me.BtnMenuSelectCustomer.Size = New System.Drawing.Size(171, 75)
        Me.BtnMenuSelectCustomer.TabIndex = 12
        Me.BtnMenuSelectCustomer.Text = "Destinatari"
        Me.BtnMenuSelectCustomer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnMenuSelectCustomer.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnMenuSelectCustomer.UseVisualStyleBackColor = False
        '
        'BtnMenuWriteMail
        '
        Me.BtnMenuWriteMail.BackColor = System.Drawing.SystemColors.Control
        Me.BtnMenuWriteMail.BackgroundImage = CType(resources.GetObject("BtnMenuWriteMail.BackgroundImage"), System.Drawing.Image)
        Me.BtnMenuWriteMail.FlatAppearance.BorderSize = 2
        Me.BtnMenuWriteMail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMenuWriteMail.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnMenuWriteMail.ForeColor = System.Drawing.Color.White
        Me.BtnMenuWriteMail.Image = CType(resources.GetObject("BtnMenuWriteMail.Image"), System.Drawing.Image)
        Me.BtnMenuWriteMail.Location = New System.Drawing.Point(15, 155)
        Me.BtnMenuWriteMail.Name = "BtnMenuWriteMail"
        Me.BtnMenuWriteMail.Size = New System.Drawing.Size(170, 75)
        Me.BtnMenuWriteMail.TabIndex = 11
        Me.BtnMenuWriteMail.Text = "Componi Mail"
        Me.BtnMenuWriteMail.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnMenuWriteMail.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnMenuWriteMail.UseVisualStyleBackColor = False
        '
        'FrmMailMarketing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1437, 752)
        Me.Controls.Add(Me.PanelSendMail)
        Me.Controls.Add(Me.PanelMenu)
        Me.Controls.Add(Me.PanelSelectCustomer)
        Me.Controls.Add(Me.PanelWriteMail)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmMailMarketing"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Business Mail Pro"
        CType(Me.DGVCustomFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabClienti.ResumeLayout(False)
        Me.TabClienti.PerformLayout()
        CType(Me.DGVCustomer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabFiltri.ResumeLayout(False)
        Me.TabFiltri.PerformLayout()
        CType(Me.DGVFiltriSpeciali, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageElenco.ResumeLayout(False)
        Me.TabPageElenco.PerformLayout()
        CType(Me.DGVAppoMailForGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGVSelectedMail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelSelectCustomer.ResumeLayout(False)
        Me.PanelSelectCustomer.PerformLayout()
        CType(Me.PBSelezDestinatari, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelWriteMail.ResumeLayout(False)
        Me.PanelWriteMail.PerformLayout()
        Me.PanelImpostazioni.ResumeLayout(False)
        Me.PanelImpostazioni.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelSendMail.ResumeLayout(False)
        Me.PanelSendMail.PerformLayout()
        Me.GroupBoxResultInvio.ResumeLayout(False)
        Me.GroupBoxResultInvio.PerformLayout()
        CType(Me.PictureKO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureOK, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
