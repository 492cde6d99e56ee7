<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDoc
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nella finestra del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDoc))
        Me.DGVDocument = New System.Windows.Forms.DataGridView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtAZPIVAZI = New System.Windows.Forms.TextBox()
        Me.GBAzienda = New System.Windows.Forms.GroupBox()
        Me.BtnReadDatiAzienda = New System.Windows.Forms.Button()
        Me.LblAlertAzienda = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtAZCODFISAZI = New System.Windows.Forms.TextBox()
        Me.GBFiltri = New System.Windows.Forms.GroupBox()
        Me.BtnExtract = New System.Windows.Forms.Button()
        Me.RBEsportati = New System.Windows.Forms.RadioButton()
        Me.RBDaEsportare = New System.Windows.Forms.RadioButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.DTPToDate = New System.Windows.Forms.DateTimePicker()
        Me.DTPFromDate = New System.Windows.Forms.DateTimePicker()
        Me.LblAlert = New System.Windows.Forms.Label()
        Me.LblSelect = New System.Windows.Forms.Label()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.BtnMenuWriteCSV = New System.Windows.Forms.Button()
        CType(Me.DGVDocument, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBAzienda.SuspendLayout()
        Me.GBFiltri.SuspendLayout()
        Me.SuspendLayout()
        '
        'DGVDocument
        '
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGVDocument.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGVDocument.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGVDocument.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVDocument.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DGVDocument.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGVDocument.DefaultCellStyle = DataGridViewCellStyle3
        Me.DGVDocument.Location = New System.Drawing.Point(8, 127)
        Me.DGVDocument.Name = "DGVDocument"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Verdana", 9.75!)
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGVDocument.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DGVDocument.Size = New System.Drawing.Size(1148, 480)
        Me.DGVDocument.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label6.Location = New System.Drawing.Point(3, 28)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(120, 14)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "P. IVA Proprietario"
        '
        'TxtAZPIVAZI
        '
        Me.TxtAZPIVAZI.Location = New System.Drawing.Point(129, 21)
        Me.TxtAZPIVAZI.Name = "TxtAZPIVAZI"
        Me.TxtAZPIVAZI.Size = New System.Drawing.Size(242, 22)
        Me.TxtAZPIVAZI.TabIndex = 0
        '
        'GBAzienda
        '
        Me.GBAzienda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBAzienda.Controls.Add(Me.BtnReadDatiAzienda)
        Me.GBAzienda.Controls.Add(Me.LblAlertAzienda)
        Me.GBAzienda.Controls.Add(Me.Label4)
        Me.GBAzienda.Controls.Add(Me.TxtAZCODFISAZI)
        Me.GBAzienda.Controls.Add(Me.TxtAZPIVAZI)
        Me.GBAzienda.Controls.Add(Me.Label6)
        Me.GBAzienda.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.GBAzienda.Location = New System.Drawing.Point(750, 11)
        Me.GBAzienda.Name = "GBAzienda"
        Me.GBAzienda.Size = New System.Drawing.Size(405, 108)
        Me.GBAzienda.TabIndex = 1
        Me.GBAzienda.TabStop = False
        Me.GBAzienda.Text = "DATI AZIENDA"
        '
        'BtnReadDatiAzienda
        '
        Me.BtnReadDatiAzienda.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold)
        Me.BtnReadDatiAzienda.Image = CType(resources.GetObject("BtnReadDatiAzienda.Image"), System.Drawing.Image)
        Me.BtnReadDatiAzienda.Location = New System.Drawing.Point(335, 70)
        Me.BtnReadDatiAzienda.Name = "BtnReadDatiAzienda"
        Me.BtnReadDatiAzienda.Size = New System.Drawing.Size(35, 34)
        Me.BtnReadDatiAzienda.TabIndex = 2
        Me.BtnReadDatiAzienda.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnReadDatiAzienda.UseVisualStyleBackColor = True
        '
        'LblAlertAzienda
        '
        Me.LblAlertAzienda.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblAlertAzienda.AutoSize = True
        Me.LblAlertAzienda.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAlertAzienda.ForeColor = System.Drawing.Color.Red
        Me.LblAlertAzienda.Location = New System.Drawing.Point(376, 48)
        Me.LblAlertAzienda.Name = "LblAlertAzienda"
        Me.LblAlertAzienda.Size = New System.Drawing.Size(20, 18)
        Me.LblAlertAzienda.TabIndex = 3
        Me.LblAlertAzienda.Text = "!!"
        Me.LblAlertAzienda.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.Label4.Location = New System.Drawing.Point(16, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 14)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "C.F. Proprietario"
        '
        'TxtAZCODFISAZI
        '
        Me.TxtAZCODFISAZI.Location = New System.Drawing.Point(129, 47)
        Me.TxtAZCODFISAZI.Name = "TxtAZCODFISAZI"
        Me.TxtAZCODFISAZI.Size = New System.Drawing.Size(241, 22)
        Me.TxtAZCODFISAZI.TabIndex = 1
        '
        'GBFiltri
        '
        Me.GBFiltri.Controls.Add(Me.BtnExtract)
        Me.GBFiltri.Controls.Add(Me.RBEsportati)
        Me.GBFiltri.Controls.Add(Me.RBDaEsportare)
        Me.GBFiltri.Controls.Add(Me.Label9)
        Me.GBFiltri.Controls.Add(Me.Label3)
        Me.GBFiltri.Controls.Add(Me.Label5)
        Me.GBFiltri.Controls.Add(Me.DTPToDate)
        Me.GBFiltri.Controls.Add(Me.DTPFromDate)
        Me.GBFiltri.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.GBFiltri.Location = New System.Drawing.Point(9, 12)
        Me.GBFiltri.Name = "GBFiltri"
        Me.GBFiltri.Size = New System.Drawing.Size(506, 108)
        Me.GBFiltri.TabIndex = 0
        Me.GBFiltri.TabStop = False
        Me.GBFiltri.Text = "FILTRI RICERCA"
        '
        'BtnExtract
        '
        Me.BtnExtract.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnExtract.BackColor = System.Drawing.SystemColors.Control
        Me.BtnExtract.BackgroundImage = CType(resources.GetObject("BtnExtract.BackgroundImage"), System.Drawing.Image)
        Me.BtnExtract.FlatAppearance.BorderSize = 2
        Me.BtnExtract.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnExtract.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.BtnExtract.ForeColor = System.Drawing.Color.White
        Me.BtnExtract.Location = New System.Drawing.Point(395, 49)
        Me.BtnExtract.Name = "BtnExtract"
        Me.BtnExtract.Size = New System.Drawing.Size(93, 37)
        Me.BtnExtract.TabIndex = 4
        Me.BtnExtract.Text = "Estrai"
        Me.BtnExtract.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnExtract.UseVisualStyleBackColor = False
        '
        'RBEsportati
        '
        Me.RBEsportati.AutoSize = True
        Me.RBEsportati.Location = New System.Drawing.Point(200, 69)
        Me.RBEsportati.Name = "RBEsportati"
        Me.RBEsportati.Size = New System.Drawing.Size(152, 18)
        Me.RBEsportati.TabIndex = 3
        Me.RBEsportati.Text = "Documenti Esportati"
        Me.RBEsportati.UseVisualStyleBackColor = True
        '
        'RBDaEsportare
        '
        Me.RBDaEsportare.AutoSize = True
        Me.RBDaEsportare.Checked = True
        Me.RBDaEsportare.Location = New System.Drawing.Point(200, 47)
        Me.RBDaEsportare.Name = "RBDaEsportare"
        Me.RBDaEsportare.Size = New System.Drawing.Size(177, 18)
        Me.RBDaEsportare.TabIndex = 2
        Me.RBDaEsportare.TabStop = True
        Me.RBDaEsportare.Text = "Documenti da Esportare"
        Me.RBDaEsportare.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(31, 73)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(15, 14)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "a"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(7, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(210, 14)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Periodo di estrazione documenti"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(26, 50)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(23, 14)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "da"
        '
        'DTPToDate
        '
        Me.DTPToDate.CalendarFont = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTPToDate.CalendarForeColor = System.Drawing.Color.DarkGray
        Me.DTPToDate.CalendarMonthBackground = System.Drawing.Color.WhiteSmoke
        Me.DTPToDate.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTPToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DTPToDate.Location = New System.Drawing.Point(52, 70)
        Me.DTPToDate.MinDate = New Date(1799, 12, 31, 0, 0, 0, 0)
        Me.DTPToDate.Name = "DTPToDate"
        Me.DTPToDate.Size = New System.Drawing.Size(116, 20)
        Me.DTPToDate.TabIndex = 1
        '
        'DTPFromDate
        '
        Me.DTPFromDate.CalendarFont = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTPFromDate.CalendarForeColor = System.Drawing.Color.DarkGray
        Me.DTPFromDate.CalendarMonthBackground = System.Drawing.Color.WhiteSmoke
        Me.DTPFromDate.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTPFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DTPFromDate.Location = New System.Drawing.Point(52, 46)
        Me.DTPFromDate.MinDate = New Date(1799, 12, 31, 0, 0, 0, 0)
        Me.DTPFromDate.Name = "DTPFromDate"
        Me.DTPFromDate.Size = New System.Drawing.Size(116, 20)
        Me.DTPFromDate.TabIndex = 0
        '
        'LblAlert
        '
        Me.LblAlert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblAlert.AutoSize = True
        Me.LblAlert.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAlert.ForeColor = System.Drawing.Color.Red
        Me.LblAlert.Location = New System.Drawing.Point(15, 614)
        Me.LblAlert.Name = "LblAlert"
        Me.LblAlert.Size = New System.Drawing.Size(20, 18)
        Me.LblAlert.TabIndex = 3
        Me.LblAlert.Text = "!!"
        Me.LblAlert.Visible = False
        '
        'LblSelect
        '
        Me.LblSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblSelect.AutoSize = True
        Me.LblSelect.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSelect.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblSelect.Location = New System.Drawing.Point(37, 617)
        Me.LblSelect.Name = "LblSelect"
        Me.LblSelect.Size = New System.Drawing.Size(77, 13)
        Me.LblSelect.TabIndex = 32
        Me.LblSelect.Text = "Selezionati: "
        '
        'BtnExit
        '
        Me.BtnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnExit.BackColor = System.Drawing.SystemColors.Control
        Me.BtnExit.BackgroundImage = CType(resources.GetObject("BtnExit.BackgroundImage"), System.Drawing.Image)
        Me.BtnExit.FlatAppearance.BorderSize = 2
        Me.BtnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnExit.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.BtnExit.ForeColor = System.Drawing.Color.White
        Me.BtnExit.Location = New System.Drawing.Point(1064, 617)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(93, 37)
        Me.BtnExit.TabIndex = 5
        Me.BtnExit.Text = "Esci"
        Me.BtnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnExit.UseVisualStyleBackColor = False
        '
        'BtnMenuWriteCSV
        '
        Me.BtnMenuWriteCSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnMenuWriteCSV.BackColor = System.Drawing.SystemColors.Control
        Me.BtnMenuWriteCSV.BackgroundImage = CType(resources.GetObject("BtnMenuWriteCSV.BackgroundImage"), System.Drawing.Image)
        Me.BtnMenuWriteCSV.FlatAppearance.BorderSize = 2
        Me.BtnMenuWriteCSV.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMenuWriteCSV.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.BtnMenuWriteCSV.ForeColor = System.Drawing.Color.White
        Me.BtnMenuWriteCSV.Location = New System.Drawing.Point(964, 617)
        Me.BtnMenuWriteCSV.Name = "BtnMenuWriteCSV"
        Me.BtnMenuWriteCSV.Size = New System.Drawing.Size(93, 37)
        Me.BtnMenuWriteCSV.TabIndex = 4
        Me.BtnMenuWriteCSV.Text = "Export CSV"
        Me.BtnMenuWriteCSV.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnMenuWriteCSV.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnMenuWriteCSV.UseVisualStyleBackColor = False
        '
        'FrmDoc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.ClientSize = New System.Drawing.Size(1202, 684)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.LblAlert)
        Me.Controls.Add(Me.LblSelect)
        Me.Controls.Add(Me.GBFiltri)
        Me.Controls.Add(Me.GBAzienda)
        Me.Controls.Add(Me.BtnMenuWriteCSV)
        Me.Controls.Add(Me.DGVDocument)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(1000, 723)
        Me.Name = "FrmDoc"
        Me.RightToLeftLayout = True
        Me.Text = "Primo - 730 Tessere Sanitarie"
        CType(Me.DGVDocument, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBAzienda.ResumeLayout(False)
        Me.GBAzienda.PerformLayout()
        Me.GBFiltri.ResumeLayout(False)
        Me.GBFiltri.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DGVDocument As System.Windows.Forms.DataGridView
    Friend WithEvents BtnMenuWriteCSV As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtAZPIVAZI As System.Windows.Forms.TextBox
    Friend WithEvents GBAzienda As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtAZCODFISAZI As System.Windows.Forms.TextBox
    Friend WithEvents GBFiltri As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DTPToDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents DTPFromDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents RBEsportati As System.Windows.Forms.RadioButton
    Friend WithEvents RBDaEsportare As System.Windows.Forms.RadioButton
    Friend WithEvents LblAlert As System.Windows.Forms.Label
    Friend WithEvents LblSelect As System.Windows.Forms.Label
    Friend WithEvents LblAlertAzienda As System.Windows.Forms.Label
    Friend WithEvents BtnReadDatiAzienda As System.Windows.Forms.Button
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents BtnExtract As System.Windows.Forms.Button
End Class
