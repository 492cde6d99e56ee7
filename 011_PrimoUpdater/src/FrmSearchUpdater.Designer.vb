<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSearchUpdater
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSearchUpdater))
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.TxtPathFile = New System.Windows.Forms.TextBox()
        Me.TxtRemotePath = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblMsgContact = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LblRemoteVersion = New System.Windows.Forms.Label()
        Me.LblLocalVersion = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LinkDownload = New System.Windows.Forms.LinkLabel()
        Me.LblWaitDownload = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LblMsgContratto = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnExit
        '
        Me.BtnExit.Image = CType(resources.GetObject("BtnExit.Image"), System.Drawing.Image)
        Me.BtnExit.Location = New System.Drawing.Point(312, 243)
        Me.BtnExit.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(55, 50)
        Me.BtnExit.TabIndex = 0
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'TxtPathFile
        '
        Me.TxtPathFile.Location = New System.Drawing.Point(158, 243)
        Me.TxtPathFile.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtPathFile.Name = "TxtPathFile"
        Me.TxtPathFile.Size = New System.Drawing.Size(151, 20)
        Me.TxtPathFile.TabIndex = 1
        Me.TxtPathFile.Text = "E:\Progetti VB\CIS - OBRANIA\Agg OBRANIA\GestContratti.exe"
        Me.TxtPathFile.Visible = False
        '
        'TxtRemotePath
        '
        Me.TxtRemotePath.Location = New System.Drawing.Point(158, 265)
        Me.TxtRemotePath.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtRemotePath.Name = "TxtRemotePath"
        Me.TxtRemotePath.Size = New System.Drawing.Size(151, 20)
        Me.TxtRemotePath.TabIndex = 7
        Me.TxtRemotePath.Text = "http://www.solradex.it/update/verfile.txt"
        Me.TxtRemotePath.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(153, 238)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.InitialImage = CType(resources.GetObject("PictureBox2.InitialImage"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(0, 243)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(2)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(153, 41)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox2.TabIndex = 12
        Me.PictureBox2.TabStop = False
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label3.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.DarkRed
        Me.Label3.Location = New System.Drawing.Point(149, 96)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(253, 56)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "E' disponibile un Importante aggiornamento di PRIMO"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label3.Visible = False
        '
        'LblMsgContact
        '
        Me.LblMsgContact.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMsgContact.ForeColor = System.Drawing.Color.DarkRed
        Me.LblMsgContact.Location = New System.Drawing.Point(194, 130)
        Me.LblMsgContact.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblMsgContact.Name = "LblMsgContact"
        Me.LblMsgContact.Size = New System.Drawing.Size(288, 32)
        Me.LblMsgContact.TabIndex = 14
        Me.LblMsgContact.Text = "Contatta il tuo Centro di Assistenza"
        Me.LblMsgContact.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblMsgContact.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LblRemoteVersion)
        Me.GroupBox1.Controls.Add(Me.LblLocalVersion)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Location = New System.Drawing.Point(158, 6)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(362, 122)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        '
        'LblRemoteVersion
        '
        Me.LblRemoteVersion.Font = New System.Drawing.Font("Arial", 14.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.LblRemoteVersion.ForeColor = System.Drawing.Color.MidnightBlue
        Me.LblRemoteVersion.Location = New System.Drawing.Point(248, 81)
        Me.LblRemoteVersion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblRemoteVersion.Name = "LblRemoteVersion"
        Me.LblRemoteVersion.Size = New System.Drawing.Size(90, 32)
        Me.LblRemoteVersion.TabIndex = 18
        Me.LblRemoteVersion.Text = "1.6.9"
        Me.LblRemoteVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblLocalVersion
        '
        Me.LblLocalVersion.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLocalVersion.ForeColor = System.Drawing.Color.MidnightBlue
        Me.LblLocalVersion.Location = New System.Drawing.Point(248, 49)
        Me.LblLocalVersion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblLocalVersion.Name = "LblLocalVersion"
        Me.LblLocalVersion.Size = New System.Drawing.Size(90, 32)
        Me.LblLocalVersion.TabIndex = 17
        Me.LblLocalVersion.Text = "1.6.9"
        Me.LblLocalVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label7.Location = New System.Drawing.Point(4, 81)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(237, 32)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Nuova Versione Disponibile:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label6.Location = New System.Drawing.Point(4, 49)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(238, 32)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Versione Locale:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.MidnightBlue
        Me.Label5.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label5.Location = New System.Drawing.Point(4, 15)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(349, 27)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Verifica Aggiornamenti"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'LinkDownload
        '
        Me.LinkDownload.AutoSize = True
        Me.LinkDownload.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkDownload.Location = New System.Drawing.Point(190, 162)
        Me.LinkDownload.Name = "LinkDownload"
        Me.LinkDownload.Size = New System.Drawing.Size(316, 18)
        Me.LinkDownload.TabIndex = 16
        Me.LinkDownload.TabStop = True
        Me.LinkDownload.Text = "Clicca qui per installare l'aggiornamento *"
        '
        'LblWaitDownload
        '
        Me.LblWaitDownload.BackColor = System.Drawing.Color.Gainsboro
        Me.LblWaitDownload.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblWaitDownload.ForeColor = System.Drawing.Color.DarkRed
        Me.LblWaitDownload.Location = New System.Drawing.Point(190, 207)
        Me.LblWaitDownload.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblWaitDownload.Name = "LblWaitDownload"
        Me.LblWaitDownload.Size = New System.Drawing.Size(306, 22)
        Me.LblWaitDownload.TabIndex = 17
        Me.LblWaitDownload.Text = "Download in corso... Attendere..."
        Me.LblWaitDownload.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblWaitDownload.Visible = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Arial", 7.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(225, 185)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(0, 11)
        Me.LinkLabel1.TabIndex = 18
        '
        'LblMsgContratto
        '
        Me.LblMsgContratto.Font = New System.Drawing.Font("Arial", 7.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMsgContratto.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblMsgContratto.Location = New System.Drawing.Point(190, 180)
        Me.LblMsgContratto.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblMsgContratto.Name = "LblMsgContratto"
        Me.LblMsgContratto.Size = New System.Drawing.Size(320, 17)
        Me.LblMsgContratto.TabIndex = 19
        Me.LblMsgContratto.Text = "* (solo se in regola con il Canone di Manutenzione)"
        Me.LblMsgContratto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrmSearchUpdater
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(526, 296)
        Me.Controls.Add(Me.LblMsgContratto)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.LblWaitDownload)
        Me.Controls.Add(Me.LinkDownload)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LblMsgContact)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.TxtRemotePath)
        Me.Controls.Add(Me.TxtPathFile)
        Me.Controls.Add(Me.BtnExit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(542, 335)
        Me.MinimumSize = New System.Drawing.Size(542, 39)
        Me.Name = "FrmSearchUpdater"
        Me.Text = "PRIMO"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents TxtPathFile As System.Windows.Forms.TextBox
    Friend WithEvents TxtRemotePath As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LblMsgContact As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LblRemoteVersion As System.Windows.Forms.Label
    Friend WithEvents LblLocalVersion As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LinkDownload As System.Windows.Forms.LinkLabel
    Friend WithEvents LblWaitDownload As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LblMsgContratto As System.Windows.Forms.Label
End Class
