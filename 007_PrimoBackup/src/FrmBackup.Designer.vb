<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBackup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBackup))
        Me.TxtPathDb = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolTipAlert = New System.Windows.Forms.ToolTip(Me.components)
        Me.PicAlert = New System.Windows.Forms.PictureBox()
        Me.GBBackup = New System.Windows.Forms.GroupBox()
        Me.GBSyncroWeb = New System.Windows.Forms.GroupBox()
        Me.TxtPathSyncro = New System.Windows.Forms.TextBox()
        Me.ChkVerExe = New System.Windows.Forms.CheckBox()
        Me.LblLastBackupFile = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LblNextBackup = New System.Windows.Forms.Label()
        Me.LblLastBackup = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GBProgrammazione = New System.Windows.Forms.GroupBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtMinuti = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmbStoricizza = New System.Windows.Forms.ComboBox()
        Me.ChkStoricizza = New System.Windows.Forms.CheckBox()
        Me.BtnDestination = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtDestinationPath = New System.Windows.Forms.TextBox()
        Me.BtnExecute = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.BtnLog = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTipLastFileBackup = New System.Windows.Forms.ToolTip(Me.components)
        Me.BtnNascondi = New System.Windows.Forms.Button()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TimerProcess = New System.Windows.Forms.Timer(Me.components)
        Me.mnuMainMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.PicLogo = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ParametriToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImpostazioniToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.LblWaiting = New System.Windows.Forms.Label()
        Me.TimerWebService = New System.Windows.Forms.Timer(Me.components)
        Me.Button4 = New System.Windows.Forms.Button()
        CType(Me.PicAlert, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBBackup.SuspendLayout()
        Me.GBSyncroWeb.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GBProgrammazione.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuMainMenu.SuspendLayout()
        CType(Me.PicLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtPathDb
        '
        Me.TxtPathDb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPathDb.Location = New System.Drawing.Point(15, 78)
        Me.TxtPathDb.Name = "TxtPathDb"
        Me.TxtPathDb.ReadOnly = True
        Me.TxtPathDb.Size = New System.Drawing.Size(568, 21)
        Me.TxtPathDb.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 57)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 15)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Nome Database"
        '
        'PicAlert
        '
        Me.PicAlert.BackColor = System.Drawing.Color.Silver
        Me.PicAlert.Image = My.Resources.Resources.__
        Me.PicAlert.Location = New System.Drawing.Point(591, 74)
        Me.PicAlert.Name = "PicAlert"
        Me.PicAlert.Size = New System.Drawing.Size(25, 25)
        Me.PicAlert.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicAlert.TabIndex = 4
        Me.PicAlert.TabStop = False
        Me.ToolTipAlert.SetToolTip(Me.PicAlert, "ATTENZIONE!  Percorso non valido!")
        Me.PicAlert.Visible = False
        '
        'GBBackup
        '
        Me.GBBackup.Controls.Add(Me.GBSyncroWeb)
        Me.GBBackup.Controls.Add(Me.ChkVerExe)
        Me.GBBackup.Controls.Add(Me.LblLastBackupFile)
        Me.GBBackup.Controls.Add(Me.Label6)
        Me.GBBackup.Controls.Add(Me.LblNextBackup)
        Me.GBBackup.Controls.Add(Me.LblLastBackup)
        Me.GBBackup.Controls.Add(Me.Panel1)
        Me.GBBackup.Controls.Add(Me.BtnDestination)
        Me.GBBackup.Controls.Add(Me.Label2)
        Me.GBBackup.Controls.Add(Me.TxtDestinationPath)
        Me.GBBackup.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBBackup.ForeColor = System.Drawing.Color.MediumBlue
        Me.GBBackup.Location = New System.Drawing.Point(15, 105)
        Me.GBBackup.Name = "GBBackup"
        Me.GBBackup.Size = New System.Drawing.Size(609, 282)
        Me.GBBackup.TabIndex = 2
        Me.GBBackup.TabStop = False
        Me.GBBackup.Text = "Backup Database"
        '
        'GBSyncroWeb
        '
        Me.GBSyncroWeb.Controls.Add(Me.TxtPathSyncro)
        Me.GBSyncroWeb.Location = New System.Drawing.Point(6, 51)
        Me.GBSyncroWeb.Name = "GBSyncroWeb"
        Me.GBSyncroWeb.Size = New System.Drawing.Size(573, 45)
        Me.GBSyncroWeb.TabIndex = 10
        Me.GBSyncroWeb.TabStop = False
        Me.GBSyncroWeb.Text = "Sincronizzazione Web"
        Me.GBSyncroWeb.Visible = False
        '
        'TxtPathSyncro
        '
        Me.TxtPathSyncro.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPathSyncro.Location = New System.Drawing.Point(10, 18)
        Me.TxtPathSyncro.Name = "TxtPathSyncro"
        Me.TxtPathSyncro.ReadOnly = True
        Me.TxtPathSyncro.Size = New System.Drawing.Size(550, 21)
        Me.TxtPathSyncro.TabIndex = 2
        '
        'ChkVerExe
        '
        Me.ChkVerExe.AutoSize = True
        Me.ChkVerExe.Enabled = False
        Me.ChkVerExe.ForeColor = System.Drawing.Color.Navy
        Me.ChkVerExe.Location = New System.Drawing.Point(6, 255)
        Me.ChkVerExe.Name = "ChkVerExe"
        Me.ChkVerExe.Size = New System.Drawing.Size(198, 19)
        Me.ChkVerExe.TabIndex = 9
        Me.ChkVerExe.Text = "Verifica esecuzione Primo.exe"
        Me.ChkVerExe.UseVisualStyleBackColor = True
        '
        'LblLastBackupFile
        '
        Me.LblLastBackupFile.AutoSize = True
        Me.LblLastBackupFile.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLastBackupFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblLastBackupFile.Location = New System.Drawing.Point(317, 219)
        Me.LblLastBackupFile.Name = "LblLastBackupFile"
        Me.LblLastBackupFile.Size = New System.Drawing.Size(16, 15)
        Me.LblLastBackupFile.TabIndex = 8
        Me.LblLastBackupFile.Text = "..."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(317, 194)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 15)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Ultimo file backup:"
        '
        'LblNextBackup
        '
        Me.LblNextBackup.AutoSize = True
        Me.LblNextBackup.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNextBackup.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblNextBackup.Location = New System.Drawing.Point(317, 141)
        Me.LblNextBackup.Name = "LblNextBackup"
        Me.LblNextBackup.Size = New System.Drawing.Size(107, 15)
        Me.LblNextBackup.TabIndex = 6
        Me.LblNextBackup.Text = "Prossimo backup:"
        '
        'LblLastBackup
        '
        Me.LblLastBackup.AutoSize = True
        Me.LblLastBackup.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLastBackup.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblLastBackup.Location = New System.Drawing.Point(317, 112)
        Me.LblLastBackup.Name = "LblLastBackup"
        Me.LblLastBackup.Size = New System.Drawing.Size(89, 15)
        Me.LblLastBackup.TabIndex = 5
        Me.LblLastBackup.Text = "Ultimo backup:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GBProgrammazione)
        Me.Panel1.Location = New System.Drawing.Point(6, 105)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(305, 140)
        Me.Panel1.TabIndex = 3
        '
        'GBProgrammazione
        '
        Me.GBProgrammazione.Controls.Add(Me.PictureBox3)
        Me.GBProgrammazione.Controls.Add(Me.PictureBox2)
        Me.GBProgrammazione.Controls.Add(Me.Label4)
        Me.GBProgrammazione.Controls.Add(Me.TxtMinuti)
        Me.GBProgrammazione.Controls.Add(Me.Label3)
        Me.GBProgrammazione.Controls.Add(Me.Label5)
        Me.GBProgrammazione.Controls.Add(Me.CmbStoricizza)
        Me.GBProgrammazione.Controls.Add(Me.ChkStoricizza)
        Me.GBProgrammazione.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBProgrammazione.ForeColor = System.Drawing.Color.SteelBlue
        Me.GBProgrammazione.Location = New System.Drawing.Point(3, 3)
        Me.GBProgrammazione.Name = "GBProgrammazione"
        Me.GBProgrammazione.Size = New System.Drawing.Size(295, 130)
        Me.GBProgrammazione.TabIndex = 0
        Me.GBProgrammazione.TabStop = False
        Me.GBProgrammazione.Text = "Programmazione"
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(68, 101)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 17
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(68, 46)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(20, 20)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 16
        Me.PictureBox2.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(231, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 15)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "minuti"
        '
        'TxtMinuti
        '
        Me.TxtMinuti.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMinuti.Location = New System.Drawing.Point(158, 100)
        Me.TxtMinuti.MaxLength = 4
        Me.TxtMinuti.Name = "TxtMinuti"
        Me.TxtMinuti.Size = New System.Drawing.Size(54, 21)
        Me.TxtMinuti.TabIndex = 2
        Me.TxtMinuti.Text = "60"
        Me.TxtMinuti.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(91, 103)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 15)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Copia ogni"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(103, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(53, 15)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Mantieni"
        '
        'CmbStoricizza
        '
        Me.CmbStoricizza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbStoricizza.FormattingEnabled = True
        Me.CmbStoricizza.Items.AddRange(New Object() {"3    copie ", "5    copie ", "7    copie ", "9    copie ", "11  copie ", "13  copie ", "15  copie ", "17  copie ", "19  copie ", "21  copie ", "23  copie ", "25  copie "})
        Me.CmbStoricizza.Location = New System.Drawing.Point(158, 46)
        Me.CmbStoricizza.Name = "CmbStoricizza"
        Me.CmbStoricizza.Size = New System.Drawing.Size(114, 23)
        Me.CmbStoricizza.TabIndex = 1
        '
        'ChkStoricizza
        '
        Me.ChkStoricizza.AutoSize = True
        Me.ChkStoricizza.ForeColor = System.Drawing.Color.Navy
        Me.ChkStoricizza.Location = New System.Drawing.Point(22, 20)
        Me.ChkStoricizza.Name = "ChkStoricizza"
        Me.ChkStoricizza.Size = New System.Drawing.Size(100, 19)
        Me.ChkStoricizza.TabIndex = 0
        Me.ChkStoricizza.Text = "Storicizza DB:"
        Me.ChkStoricizza.UseVisualStyleBackColor = True
        '
        'BtnDestination
        '
        Me.BtnDestination.Image = CType(resources.GetObject("BtnDestination.Image"), System.Drawing.Image)
        Me.BtnDestination.Location = New System.Drawing.Point(575, 20)
        Me.BtnDestination.Name = "BtnDestination"
        Me.BtnDestination.Size = New System.Drawing.Size(26, 26)
        Me.BtnDestination.TabIndex = 2
        Me.BtnDestination.UseVisualStyleBackColor = True
        Me.BtnDestination.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(15, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Destinazione"
        '
        'TxtDestinationPath
        '
        Me.TxtDestinationPath.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDestinationPath.Location = New System.Drawing.Point(100, 24)
        Me.TxtDestinationPath.Name = "TxtDestinationPath"
        Me.TxtDestinationPath.ReadOnly = True
        Me.TxtDestinationPath.Size = New System.Drawing.Size(468, 21)
        Me.TxtDestinationPath.TabIndex = 1
        '
        'BtnExecute
        '
        Me.BtnExecute.Font = New System.Drawing.Font("Arial", 8.5!)
        Me.BtnExecute.Image = My.Resources.Resources.apply24
        Me.BtnExecute.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnExecute.Location = New System.Drawing.Point(636, 149)
        Me.BtnExecute.Name = "BtnExecute"
        Me.BtnExecute.Size = New System.Drawing.Size(93, 38)
        Me.BtnExecute.TabIndex = 3
        Me.BtnExecute.Text = "     Esegui (Salva)"
        Me.BtnExecute.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnExecute.UseVisualStyleBackColor = True
        '
        'BtnExit
        '
        Me.BtnExit.Font = New System.Drawing.Font("Arial", 8.45!)
        Me.BtnExit.Image = My.Resources.Resources.shutdown24
        Me.BtnExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnExit.Location = New System.Drawing.Point(636, 418)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(93, 38)
        Me.BtnExit.TabIndex = 4
        Me.BtnExit.Text = "Chiudi"
        Me.BtnExit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'BtnLog
        '
        Me.BtnLog.Font = New System.Drawing.Font("Arial", 8.45!)
        Me.BtnLog.Image = My.Resources.Resources.info24
        Me.BtnLog.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnLog.Location = New System.Drawing.Point(636, 248)
        Me.BtnLog.Name = "BtnLog"
        Me.BtnLog.Size = New System.Drawing.Size(93, 38)
        Me.BtnLog.TabIndex = 5
        Me.BtnLog.Text = "Log"
        Me.BtnLog.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnLog.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'BtnNascondi
        '
        Me.BtnNascondi.Font = New System.Drawing.Font("Arial", 8.45!)
        Me.BtnNascondi.Image = My.Resources.Resources.window_nofullscreen24
        Me.BtnNascondi.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnNascondi.Location = New System.Drawing.Point(636, 194)
        Me.BtnNascondi.Name = "BtnNascondi"
        Me.BtnNascondi.Size = New System.Drawing.Size(93, 38)
        Me.BtnNascondi.TabIndex = 6
        Me.BtnNascondi.Text = "Nascondi"
        Me.BtnNascondi.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnNascondi.UseVisualStyleBackColor = True
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'mnuMainMenu
        '
        Me.mnuMainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpen, Me.ToolStripSeparator1, Me.mnuClose})
        Me.mnuMainMenu.Name = "mnuMainMenu"
        Me.mnuMainMenu.Size = New System.Drawing.Size(149, 54)
        Me.mnuMainMenu.Text = "Apri"
        '
        'mnuOpen
        '
        Me.mnuOpen.Image = My.Resources.Resources.PrimoBackup
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.Size = New System.Drawing.Size(148, 22)
        Me.mnuOpen.Text = "Primo Backup"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(145, 6)
        '
        'mnuClose
        '
        Me.mnuClose.Image = My.Resources.Resources.shutdown24
        Me.mnuClose.Name = "mnuClose"
        Me.mnuClose.Size = New System.Drawing.Size(148, 22)
        Me.mnuClose.Text = "Chiudi"
        '
        'PicLogo
        '
        Me.PicLogo.Image = My.Resources.Resources.PrimoLogo
        Me.PicLogo.Location = New System.Drawing.Point(21, 413)
        Me.PicLogo.Name = "PicLogo"
        Me.PicLogo.Size = New System.Drawing.Size(168, 47)
        Me.PicLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicLogo.TabIndex = 7
        Me.PicLogo.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(225, 27)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 23)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "copy in remote"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ParametriToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(734, 24)
        Me.MenuStrip1.TabIndex = 9
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ParametriToolStripMenuItem
        '
        Me.ParametriToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImpostazioniToolStripMenuItem})
        Me.ParametriToolStripMenuItem.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ParametriToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.ParametriToolStripMenuItem.Image = My.Resources.Resources.advancedsettings
        Me.ParametriToolStripMenuItem.Name = "ParametriToolStripMenuItem"
        Me.ParametriToolStripMenuItem.Size = New System.Drawing.Size(92, 20)
        Me.ParametriToolStripMenuItem.Text = "Parametri"
        '
        'ImpostazioniToolStripMenuItem
        '
        Me.ImpostazioniToolStripMenuItem.Image = My.Resources.Resources.LaST__Cobalt__Chat
        Me.ImpostazioniToolStripMenuItem.Name = "ImpostazioniToolStripMenuItem"
        Me.ImpostazioniToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.ImpostazioniToolStripMenuItem.Text = "Impostazioni"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(311, 27)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(79, 23)
        Me.Button2.TabIndex = 10
        Me.Button2.Text = "Verify Db"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(130, 27)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(89, 23)
        Me.Button3.TabIndex = 11
        Me.Button3.Text = "Write INI"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'LblWaiting
        '
        Me.LblWaiting.BackColor = System.Drawing.Color.Transparent
        Me.LblWaiting.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblWaiting.ForeColor = System.Drawing.Color.Maroon
        Me.LblWaiting.Location = New System.Drawing.Point(218, 426)
        Me.LblWaiting.Name = "LblWaiting"
        Me.LblWaiting.Size = New System.Drawing.Size(406, 18)
        Me.LblWaiting.TabIndex = 12
        Me.LblWaiting.Text = "Elaborazione in corso..."
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Arial", 8.45!)
        Me.Button4.Image = My.Resources.Resources.info24
        Me.Button4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button4.Location = New System.Drawing.Point(636, 324)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(93, 38)
        Me.Button4.TabIndex = 13
        Me.Button4.Text = "TEST"
        Me.Button4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'FrmBackup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ClientSize = New System.Drawing.Size(734, 478)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.LblWaiting)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PicLogo)
        Me.Controls.Add(Me.BtnNascondi)
        Me.Controls.Add(Me.BtnLog)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnExecute)
        Me.Controls.Add(Me.GBBackup)
        Me.Controls.Add(Me.PicAlert)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtPathDb)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximumSize = New System.Drawing.Size(750, 517)
        Me.MinimumSize = New System.Drawing.Size(750, 517)
        Me.Name = "FrmBackup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.PicAlert, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBBackup.ResumeLayout(False)
        Me.GBBackup.PerformLayout()
        Me.GBSyncroWeb.ResumeLayout(False)
        Me.GBSyncroWeb.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.GBProgrammazione.ResumeLayout(False)
        Me.GBProgrammazione.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuMainMenu.ResumeLayout(False)
        CType(Me.PicLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtPathDb As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PicAlert As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTipAlert As System.Windows.Forms.ToolTip
    Friend WithEvents GBBackup As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtDestinationPath As System.Windows.Forms.TextBox
    Friend WithEvents BtnDestination As System.Windows.Forms.Button
    Friend WithEvents BtnExecute As System.Windows.Forms.Button
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GBProgrammazione As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtMinuti As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CmbStoricizza As System.Windows.Forms.ComboBox
    Friend WithEvents ChkStoricizza As System.Windows.Forms.CheckBox
    Friend WithEvents LblLastBackup As System.Windows.Forms.Label
    Friend WithEvents LblNextBackup As System.Windows.Forms.Label
    Friend WithEvents LblLastBackupFile As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents BtnLog As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ToolTipLastFileBackup As System.Windows.Forms.ToolTip
    Friend WithEvents BtnNascondi As System.Windows.Forms.Button
    Friend WithEvents ChkVerExe As System.Windows.Forms.CheckBox
    Friend WithEvents TimerProcess As System.Windows.Forms.Timer
    Friend WithEvents mnuMainMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PicLogo As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ParametriToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImpostazioniToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GBSyncroWeb As System.Windows.Forms.GroupBox
    Friend WithEvents TxtPathSyncro As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents LblWaiting As System.Windows.Forms.Label
    Friend WithEvents TimerWebService As System.Windows.Forms.Timer
    Friend WithEvents Button4 As System.Windows.Forms.Button

End Class
