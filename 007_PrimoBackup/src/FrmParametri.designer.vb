<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmParametri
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmParametri))
        Me.GBFtp = New System.Windows.Forms.GroupBox()
        Me.PicAlert = New System.Windows.Forms.PictureBox()
        Me.TxtExt = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtFtpPsw = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtFtpUser = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtFTPHost = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnExecute = New System.Windows.Forms.Button()
        Me.GBSyncro = New System.Windows.Forms.GroupBox()
        Me.LblDisabledStoricizzaFile = New System.Windows.Forms.Label()
        Me.GBWebFlag = New System.Windows.Forms.GroupBox()
        Me.GBCurrencyDays = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtSettingCurrencyDays = New System.Windows.Forms.TextBox()
        Me.LblCurrencyDays = New System.Windows.Forms.Label()
        Me.BtnUpdateWebService = New System.Windows.Forms.Button()
        Me.ChkVerfDB = New System.Windows.Forms.CheckBox()
        Me.ChkUNLKNS = New System.Windows.Forms.CheckBox()
        Me.ChkMobileApp = New System.Windows.Forms.CheckBox()
        Me.OptOnlyLocal = New System.Windows.Forms.RadioButton()
        Me.OptWebLocal = New System.Windows.Forms.RadioButton()
        Me.OptSyncro = New System.Windows.Forms.RadioButton()
        Me.ToolTipAlert = New System.Windows.Forms.ToolTip(Me.components)
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.BtnLockUnlockAdmin = New System.Windows.Forms.Button()
        Me.GBPassword = New System.Windows.Forms.GroupBox()
        Me.BtnOkPsw = New System.Windows.Forms.Button()
        Me.TxtAdminPsw = New System.Windows.Forms.TextBox()
        Me.GBFtp.SuspendLayout()
        CType(Me.PicAlert, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBSyncro.SuspendLayout()
        Me.GBWebFlag.SuspendLayout()
        Me.GBCurrencyDays.SuspendLayout()
        Me.GBPassword.SuspendLayout()
        Me.SuspendLayout()
        '
        'GBFtp
        '
        Me.GBFtp.Controls.Add(Me.PicAlert)
        Me.GBFtp.Controls.Add(Me.TxtExt)
        Me.GBFtp.Controls.Add(Me.Label4)
        Me.GBFtp.Controls.Add(Me.TxtFtpPsw)
        Me.GBFtp.Controls.Add(Me.Label2)
        Me.GBFtp.Controls.Add(Me.TxtFtpUser)
        Me.GBFtp.Controls.Add(Me.Label1)
        Me.GBFtp.Controls.Add(Me.TxtFTPHost)
        Me.GBFtp.Controls.Add(Me.Label3)
        Me.GBFtp.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBFtp.Location = New System.Drawing.Point(12, 12)
        Me.GBFtp.Name = "GBFtp"
        Me.GBFtp.Size = New System.Drawing.Size(492, 104)
        Me.GBFtp.TabIndex = 0
        Me.GBFtp.TabStop = False
        Me.GBFtp.Text = "Parametri FTP"
        '
        'PicAlert
        '
        Me.PicAlert.BackColor = System.Drawing.Color.Silver
        Me.PicAlert.Image = My.Resources.Resources.window_nofullscreen24
        Me.PicAlert.Location = New System.Drawing.Point(458, 46)
        Me.PicAlert.Name = "PicAlert"
        Me.PicAlert.Size = New System.Drawing.Size(25, 25)
        Me.PicAlert.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicAlert.TabIndex = 8
        Me.PicAlert.TabStop = False
        Me.ToolTipAlert.SetToolTip(Me.PicAlert, "Verifica indirizzo")
        Me.PicAlert.Visible = False
        '
        'TxtExt
        '
        Me.TxtExt.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtExt.Location = New System.Drawing.Point(309, 77)
        Me.TxtExt.MaxLength = 6
        Me.TxtExt.Name = "TxtExt"
        Me.TxtExt.Size = New System.Drawing.Size(143, 21)
        Me.TxtExt.TabIndex = 7
        Me.TxtExt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(233, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Estensione"
        '
        'TxtFtpPsw
        '
        Me.TxtFtpPsw.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtFtpPsw.Location = New System.Drawing.Point(309, 50)
        Me.TxtFtpPsw.MaxLength = 0
        Me.TxtFtpPsw.Name = "TxtFtpPsw"
        Me.TxtFtpPsw.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtFtpPsw.Size = New System.Drawing.Size(143, 21)
        Me.TxtFtpPsw.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(240, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Password"
        '
        'TxtFtpUser
        '
        Me.TxtFtpUser.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtFtpUser.Location = New System.Drawing.Point(63, 50)
        Me.TxtFtpUser.MaxLength = 0
        Me.TxtFtpUser.Name = "TxtFtpUser"
        Me.TxtFtpUser.Size = New System.Drawing.Size(140, 21)
        Me.TxtFtpUser.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(16, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "User"
        '
        'TxtFTPHost
        '
        Me.TxtFTPHost.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtFTPHost.Location = New System.Drawing.Point(63, 23)
        Me.TxtFTPHost.MaxLength = 0
        Me.TxtFTPHost.Name = "TxtFTPHost"
        Me.TxtFTPHost.Size = New System.Drawing.Size(389, 21)
        Me.TxtFTPHost.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(6, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 15)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Indirizzo"
        '
        'BtnExecute
        '
        Me.BtnExecute.Font = New System.Drawing.Font("Arial", 8.5!)
        Me.BtnExecute.Image = My.Resources.Resources.apply24
        Me.BtnExecute.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnExecute.Location = New System.Drawing.Point(311, 310)
        Me.BtnExecute.Name = "BtnExecute"
        Me.BtnExecute.Size = New System.Drawing.Size(93, 38)
        Me.BtnExecute.TabIndex = 2
        Me.BtnExecute.Text = "     Salva &&  Esci"
        Me.BtnExecute.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnExecute.UseVisualStyleBackColor = True
        '
        'GBSyncro
        '
        Me.GBSyncro.Controls.Add(Me.LblDisabledStoricizzaFile)
        Me.GBSyncro.Controls.Add(Me.GBWebFlag)
        Me.GBSyncro.Controls.Add(Me.OptOnlyLocal)
        Me.GBSyncro.Controls.Add(Me.OptWebLocal)
        Me.GBSyncro.Location = New System.Drawing.Point(12, 122)
        Me.GBSyncro.Name = "GBSyncro"
        Me.GBSyncro.Size = New System.Drawing.Size(492, 176)
        Me.GBSyncro.TabIndex = 1
        Me.GBSyncro.TabStop = False
        '
        'LblDisabledStoricizzaFile
        '
        Me.LblDisabledStoricizzaFile.AutoSize = True
        Me.LblDisabledStoricizzaFile.Font = New System.Drawing.Font("Arial Narrow", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.LblDisabledStoricizzaFile.ForeColor = System.Drawing.Color.SaddleBrown
        Me.LblDisabledStoricizzaFile.Location = New System.Drawing.Point(37, 83)
        Me.LblDisabledStoricizzaFile.Name = "LblDisabledStoricizzaFile"
        Me.LblDisabledStoricizzaFile.Size = New System.Drawing.Size(191, 15)
        Me.LblDisabledStoricizzaFile.TabIndex = 7
        Me.LblDisabledStoricizzaFile.Text = "(Storicizzazione File su web disabilitata)"
        Me.LblDisabledStoricizzaFile.Visible = False
        '
        'GBWebFlag
        '
        Me.GBWebFlag.Controls.Add(Me.GBCurrencyDays)
        Me.GBWebFlag.Controls.Add(Me.BtnUpdateWebService)
        Me.GBWebFlag.Controls.Add(Me.ChkVerfDB)
        Me.GBWebFlag.Controls.Add(Me.ChkUNLKNS)
        Me.GBWebFlag.Controls.Add(Me.ChkMobileApp)
        Me.GBWebFlag.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBWebFlag.Location = New System.Drawing.Point(252, 10)
        Me.GBWebFlag.Name = "GBWebFlag"
        Me.GBWebFlag.Size = New System.Drawing.Size(231, 156)
        Me.GBWebFlag.TabIndex = 6
        Me.GBWebFlag.TabStop = False
        Me.GBWebFlag.Text = "Impostazioni Web"
        '
        'GBCurrencyDays
        '
        Me.GBCurrencyDays.Controls.Add(Me.Label5)
        Me.GBCurrencyDays.Controls.Add(Me.TxtSettingCurrencyDays)
        Me.GBCurrencyDays.Controls.Add(Me.LblCurrencyDays)
        Me.GBCurrencyDays.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBCurrencyDays.Location = New System.Drawing.Point(6, 61)
        Me.GBCurrencyDays.Name = "GBCurrencyDays"
        Me.GBCurrencyDays.Size = New System.Drawing.Size(219, 56)
        Me.GBCurrencyDays.TabIndex = 13
        Me.GBCurrencyDays.TabStop = False
        Me.GBCurrencyDays.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(175, 31)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 15)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "giorni"
        '
        'TxtSettingCurrencyDays
        '
        Me.TxtSettingCurrencyDays.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSettingCurrencyDays.Location = New System.Drawing.Point(135, 29)
        Me.TxtSettingCurrencyDays.MaxLength = 2
        Me.TxtSettingCurrencyDays.Name = "TxtSettingCurrencyDays"
        Me.TxtSettingCurrencyDays.Size = New System.Drawing.Size(39, 21)
        Me.TxtSettingCurrencyDays.TabIndex = 9
        Me.TxtSettingCurrencyDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LblCurrencyDays
        '
        Me.LblCurrencyDays.AutoSize = True
        Me.LblCurrencyDays.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCurrencyDays.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblCurrencyDays.Location = New System.Drawing.Point(2, 12)
        Me.LblCurrencyDays.Name = "LblCurrencyDays"
        Me.LblCurrencyDays.Size = New System.Drawing.Size(168, 15)
        Me.LblCurrencyDays.TabIndex = 8
        Me.LblCurrencyDays.Text = "Visualizza Importi degli ultimi "
        '
        'BtnUpdateWebService
        '
        Me.BtnUpdateWebService.Enabled = False
        Me.BtnUpdateWebService.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnUpdateWebService.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnUpdateWebService.Location = New System.Drawing.Point(118, 129)
        Me.BtnUpdateWebService.Name = "BtnUpdateWebService"
        Me.BtnUpdateWebService.Size = New System.Drawing.Size(107, 19)
        Me.BtnUpdateWebService.TabIndex = 11
        Me.BtnUpdateWebService.Text = "Aggiorna WebService"
        Me.BtnUpdateWebService.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnUpdateWebService.UseVisualStyleBackColor = True
        Me.BtnUpdateWebService.Visible = False
        '
        'ChkVerfDB
        '
        Me.ChkVerfDB.AutoSize = True
        Me.ChkVerfDB.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkVerfDB.Location = New System.Drawing.Point(15, 19)
        Me.ChkVerfDB.Name = "ChkVerfDB"
        Me.ChkVerfDB.Size = New System.Drawing.Size(125, 19)
        Me.ChkVerfDB.TabIndex = 4
        Me.ChkVerfDB.Text = "Sblocca database"
        Me.ChkVerfDB.UseVisualStyleBackColor = True
        '
        'ChkUNLKNS
        '
        Me.ChkUNLKNS.AutoSize = True
        Me.ChkUNLKNS.Enabled = False
        Me.ChkUNLKNS.Font = New System.Drawing.Font("Arial Narrow", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkUNLKNS.ForeColor = System.Drawing.Color.SaddleBrown
        Me.ChkUNLKNS.Location = New System.Drawing.Point(15, 129)
        Me.ChkUNLKNS.Name = "ChkUNLKNS"
        Me.ChkUNLKNS.Size = New System.Drawing.Size(149, 19)
        Me.ChkUNLKNS.TabIndex = 5
        Me.ChkUNLKNS.Text = "Procedura interna Syvivan"
        Me.ChkUNLKNS.UseVisualStyleBackColor = True
        Me.ChkUNLKNS.Visible = False
        '
        'ChkMobileApp
        '
        Me.ChkMobileApp.AutoSize = True
        Me.ChkMobileApp.Enabled = False
        Me.ChkMobileApp.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkMobileApp.Location = New System.Drawing.Point(15, 44)
        Me.ChkMobileApp.Name = "ChkMobileApp"
        Me.ChkMobileApp.Size = New System.Drawing.Size(155, 19)
        Me.ChkMobileApp.TabIndex = 4
        Me.ChkMobileApp.Text = "Sblocco per Mobile APP"
        Me.ChkMobileApp.UseVisualStyleBackColor = True
        '
        'OptOnlyLocal
        '
        Me.OptOnlyLocal.AutoSize = True
        Me.OptOnlyLocal.Checked = True
        Me.OptOnlyLocal.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.OptOnlyLocal.Location = New System.Drawing.Point(9, 31)
        Me.OptOnlyLocal.Name = "OptOnlyLocal"
        Me.OptOnlyLocal.Size = New System.Drawing.Size(167, 19)
        Me.OptOnlyLocal.TabIndex = 0
        Me.OptOnlyLocal.TabStop = True
        Me.OptOnlyLocal.Text = "Backup in percorso locale"
        Me.OptOnlyLocal.UseVisualStyleBackColor = True
        '
        'OptWebLocal
        '
        Me.OptWebLocal.AutoSize = True
        Me.OptWebLocal.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.OptWebLocal.Location = New System.Drawing.Point(9, 62)
        Me.OptWebLocal.Name = "OptWebLocal"
        Me.OptWebLocal.Size = New System.Drawing.Size(225, 19)
        Me.OptWebLocal.TabIndex = 1
        Me.OptWebLocal.Text = "Backup sul Web e in percorso locale"
        Me.OptWebLocal.UseVisualStyleBackColor = True
        '
        'OptSyncro
        '
        Me.OptSyncro.AutoSize = True
        Me.OptSyncro.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.OptSyncro.Location = New System.Drawing.Point(248, 304)
        Me.OptSyncro.Name = "OptSyncro"
        Me.OptSyncro.Size = New System.Drawing.Size(114, 19)
        Me.OptSyncro.TabIndex = 2
        Me.OptSyncro.Text = "Backup sul Web"
        Me.OptSyncro.UseVisualStyleBackColor = True
        Me.OptSyncro.Visible = False
        '
        'BtnExit
        '
        Me.BtnExit.Font = New System.Drawing.Font("Arial", 8.45!)
        Me.BtnExit.Image = My.Resources.Resources.shutdown24
        Me.BtnExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnExit.Location = New System.Drawing.Point(410, 310)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(93, 38)
        Me.BtnExit.TabIndex = 3
        Me.BtnExit.Text = "Chiudi"
        Me.BtnExit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'BtnLockUnlockAdmin
        '
        Me.BtnLockUnlockAdmin.BackColor = System.Drawing.Color.Transparent
        Me.BtnLockUnlockAdmin.FlatAppearance.BorderSize = 0
        Me.BtnLockUnlockAdmin.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnLockUnlockAdmin.ForeColor = System.Drawing.Color.White
        Me.BtnLockUnlockAdmin.Image = My.Resources.Resources.unlockAdmin
        Me.BtnLockUnlockAdmin.Location = New System.Drawing.Point(5, 328)
        Me.BtnLockUnlockAdmin.Name = "BtnLockUnlockAdmin"
        Me.BtnLockUnlockAdmin.Size = New System.Drawing.Size(20, 20)
        Me.BtnLockUnlockAdmin.TabIndex = 14
        Me.BtnLockUnlockAdmin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnLockUnlockAdmin.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnLockUnlockAdmin.UseVisualStyleBackColor = False
        '
        'GBPassword
        '
        Me.GBPassword.Controls.Add(Me.BtnOkPsw)
        Me.GBPassword.Controls.Add(Me.TxtAdminPsw)
        Me.GBPassword.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBPassword.Location = New System.Drawing.Point(31, 310)
        Me.GBPassword.Name = "GBPassword"
        Me.GBPassword.Size = New System.Drawing.Size(156, 48)
        Me.GBPassword.TabIndex = 13
        Me.GBPassword.TabStop = False
        Me.GBPassword.Text = "Admin"
        Me.GBPassword.Visible = False
        '
        'BtnOkPsw
        '
        Me.BtnOkPsw.AutoSize = True
        Me.BtnOkPsw.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnOkPsw.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnOkPsw.Location = New System.Drawing.Point(116, 16)
        Me.BtnOkPsw.Name = "BtnOkPsw"
        Me.BtnOkPsw.Size = New System.Drawing.Size(34, 24)
        Me.BtnOkPsw.TabIndex = 12
        Me.BtnOkPsw.Text = "OK"
        Me.BtnOkPsw.UseVisualStyleBackColor = True
        '
        'TxtAdminPsw
        '
        Me.TxtAdminPsw.Location = New System.Drawing.Point(6, 18)
        Me.TxtAdminPsw.Name = "TxtAdminPsw"
        Me.TxtAdminPsw.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtAdminPsw.Size = New System.Drawing.Size(107, 20)
        Me.TxtAdminPsw.TabIndex = 11
        '
        'FrmParametri
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(515, 365)
        Me.Controls.Add(Me.BtnLockUnlockAdmin)
        Me.Controls.Add(Me.GBPassword)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.GBSyncro)
        Me.Controls.Add(Me.BtnExecute)
        Me.Controls.Add(Me.OptSyncro)
        Me.Controls.Add(Me.GBFtp)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(531, 531)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(531, 326)
        Me.Name = "FrmParametri"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Impostazioni Parametri"
        Me.GBFtp.ResumeLayout(False)
        Me.GBFtp.PerformLayout()
        CType(Me.PicAlert, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBSyncro.ResumeLayout(False)
        Me.GBSyncro.PerformLayout()
        Me.GBWebFlag.ResumeLayout(False)
        Me.GBWebFlag.PerformLayout()
        Me.GBCurrencyDays.ResumeLayout(False)
        Me.GBCurrencyDays.PerformLayout()
        Me.GBPassword.ResumeLayout(False)
        Me.GBPassword.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GBFtp As System.Windows.Forms.GroupBox
    Friend WithEvents TxtFtpPsw As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtFtpUser As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtFTPHost As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BtnExecute As System.Windows.Forms.Button
    Friend WithEvents TxtExt As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GBSyncro As System.Windows.Forms.GroupBox
    Friend WithEvents PicAlert As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTipAlert As System.Windows.Forms.ToolTip
    Friend WithEvents OptSyncro As System.Windows.Forms.RadioButton
    Friend WithEvents OptWebLocal As System.Windows.Forms.RadioButton
    Friend WithEvents OptOnlyLocal As System.Windows.Forms.RadioButton
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents ChkMobileApp As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUNLKNS As System.Windows.Forms.CheckBox
    Friend WithEvents GBWebFlag As System.Windows.Forms.GroupBox
    Friend WithEvents ChkVerfDB As System.Windows.Forms.CheckBox
    Friend WithEvents LblDisabledStoricizzaFile As System.Windows.Forms.Label
    Friend WithEvents BtnUpdateWebService As System.Windows.Forms.Button
    Friend WithEvents BtnLockUnlockAdmin As System.Windows.Forms.Button
    Friend WithEvents GBPassword As System.Windows.Forms.GroupBox
    Friend WithEvents BtnOkPsw As System.Windows.Forms.Button
    Friend WithEvents TxtAdminPsw As System.Windows.Forms.TextBox
    Friend WithEvents GBCurrencyDays As System.Windows.Forms.GroupBox
    Friend WithEvents TxtSettingCurrencyDays As System.Windows.Forms.TextBox
    Friend WithEvents LblCurrencyDays As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
