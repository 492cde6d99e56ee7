<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImportNewContact
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.GBParameters = New System.Windows.Forms.GroupBox()
        Me.CmbConsoleLists = New System.Windows.Forms.ComboBox()
        Me.TxtIDAzienda = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LblToken = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BtnAccess = New System.Windows.Forms.Button()
        Me.TxtIDListLite = New System.Windows.Forms.TextBox()
        Me.TxtGroupNewRecipientLite = New System.Windows.Forms.TextBox()
        Me.TxtNameListLite = New System.Windows.Forms.TextBox()
        Me.TxtPswConsoleLite = New System.Windows.Forms.TextBox()
        Me.TxtUserConsoleLite = New System.Windows.Forms.TextBox()
        Me.TxtUrlConsoleLite = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.CmbGroups = New System.Windows.Forms.ComboBox()
        Me.TxtIDGroup = New System.Windows.Forms.TextBox()
        Me.BtnRecipientsSelectGroups = New System.Windows.Forms.Button()
        Me.CmbRecipientsGroup = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GBParameters.SuspendLayout()
        Me.SuspendLayout()
        '
        'GBParameters
        '
        Me.GBParameters.Controls.Add(Me.CmbRecipientsGroup)
        Me.GBParameters.Controls.Add(Me.Label7)
        Me.GBParameters.Controls.Add(Me.BtnRecipientsSelectGroups)
        Me.GBParameters.Controls.Add(Me.TxtIDGroup)
        Me.GBParameters.Controls.Add(Me.CmbGroups)
        Me.GBParameters.Controls.Add(Me.CmbConsoleLists)
        Me.GBParameters.Controls.Add(Me.TxtIDAzienda)
        Me.GBParameters.Controls.Add(Me.Label6)
        Me.GBParameters.Controls.Add(Me.LblToken)
        Me.GBParameters.Controls.Add(Me.Label5)
        Me.GBParameters.Controls.Add(Me.BtnAccess)
        Me.GBParameters.Controls.Add(Me.TxtIDListLite)
        Me.GBParameters.Controls.Add(Me.TxtGroupNewRecipientLite)
        Me.GBParameters.Controls.Add(Me.TxtNameListLite)
        Me.GBParameters.Controls.Add(Me.TxtPswConsoleLite)
        Me.GBParameters.Controls.Add(Me.TxtUserConsoleLite)
        Me.GBParameters.Controls.Add(Me.TxtUrlConsoleLite)
        Me.GBParameters.Controls.Add(Me.Label4)
        Me.GBParameters.Controls.Add(Me.Label3)
        Me.GBParameters.Controls.Add(Me.Label2)
        Me.GBParameters.Controls.Add(Me.Label1)
        Me.GBParameters.Controls.Add(Me.Label19)
        Me.GBParameters.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBParameters.Location = New System.Drawing.Point(12, 7)
        Me.GBParameters.Name = "GBParameters"
        Me.GBParameters.Size = New System.Drawing.Size(897, 438)
        Me.GBParameters.TabIndex = 0
        Me.GBParameters.TabStop = False
        Me.GBParameters.Text = "Parametri"
        '
        'CmbConsoleLists
        '
        Me.CmbConsoleLists.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbConsoleLists.FormattingEnabled = True
        Me.CmbConsoleLists.Location = New System.Drawing.Point(151, 153)
        Me.CmbConsoleLists.Name = "CmbConsoleLists"
        Me.CmbConsoleLists.Size = New System.Drawing.Size(309, 21)
        Me.CmbConsoleLists.TabIndex = 54
        '
        'TxtIDAzienda
        '
        Me.TxtIDAzienda.Location = New System.Drawing.Point(624, 121)
        Me.TxtIDAzienda.Name = "TxtIDAzienda"
        Me.TxtIDAzienda.Size = New System.Drawing.Size(91, 23)
        Me.TxtIDAzienda.TabIndex = 53
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Location = New System.Drawing.Point(559, 121)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(59, 16)
        Me.Label6.TabIndex = 52
        Me.Label6.Text = "Azienda"
        '
        'LblToken
        '
        Me.LblToken.AutoSize = True
        Me.LblToken.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblToken.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblToken.Location = New System.Drawing.Point(148, 81)
        Me.LblToken.Name = "LblToken"
        Me.LblToken.Size = New System.Drawing.Size(0, 16)
        Me.LblToken.TabIndex = 51
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label5.Location = New System.Drawing.Point(6, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(47, 16)
        Me.Label5.TabIndex = 50
        Me.Label5.Text = "Token"
        '
        'BtnAccess
        '
        Me.BtnAccess.Location = New System.Drawing.Point(822, 45)
        Me.BtnAccess.Name = "BtnAccess"
        Me.BtnAccess.Size = New System.Drawing.Size(69, 23)
        Me.BtnAccess.TabIndex = 49
        Me.BtnAccess.Text = "Accedi"
        Me.BtnAccess.UseVisualStyleBackColor = True
        '
        'TxtIDListLite
        '
        Me.TxtIDListLite.Location = New System.Drawing.Point(466, 151)
        Me.TxtIDListLite.Name = "TxtIDListLite"
        Me.TxtIDListLite.Size = New System.Drawing.Size(41, 23)
        Me.TxtIDListLite.TabIndex = 48
        '
        'TxtGroupNewRecipientLite
        '
        Me.TxtGroupNewRecipientLite.Location = New System.Drawing.Point(151, 210)
        Me.TxtGroupNewRecipientLite.Name = "TxtGroupNewRecipientLite"
        Me.TxtGroupNewRecipientLite.Size = New System.Drawing.Size(309, 23)
        Me.TxtGroupNewRecipientLite.TabIndex = 47
        '
        'TxtNameListLite
        '
        Me.TxtNameListLite.Location = New System.Drawing.Point(151, 124)
        Me.TxtNameListLite.Name = "TxtNameListLite"
        Me.TxtNameListLite.Size = New System.Drawing.Size(309, 23)
        Me.TxtNameListLite.TabIndex = 46
        '
        'TxtPswConsoleLite
        '
        Me.TxtPswConsoleLite.Location = New System.Drawing.Point(513, 45)
        Me.TxtPswConsoleLite.Name = "TxtPswConsoleLite"
        Me.TxtPswConsoleLite.Size = New System.Drawing.Size(297, 23)
        Me.TxtPswConsoleLite.TabIndex = 45
        Me.TxtPswConsoleLite.Text = ""
        Me.TxtPswConsoleLite.UseSystemPasswordChar = True
        '
        'TxtUserConsoleLite
        '
        Me.TxtUserConsoleLite.Location = New System.Drawing.Point(151, 45)
        Me.TxtUserConsoleLite.Name = "TxtUserConsoleLite"
        Me.TxtUserConsoleLite.Size = New System.Drawing.Size(309, 23)
        Me.TxtUserConsoleLite.TabIndex = 44
        Me.TxtUserConsoleLite.Text = ""
        '
        'TxtUrlConsoleLite
        '
        Me.TxtUrlConsoleLite.Location = New System.Drawing.Point(151, 16)
        Me.TxtUrlConsoleLite.Name = "TxtUrlConsoleLite"
        Me.TxtUrlConsoleLite.Size = New System.Drawing.Size(740, 23)
        Me.TxtUrlConsoleLite.TabIndex = 43
        Me.TxtUrlConsoleLite.Text = "http://console.example/console/login.aspx"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Location = New System.Drawing.Point(467, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 16)
        Me.Label4.TabIndex = 42
        Me.Label4.Text = "Psw:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Location = New System.Drawing.Point(6, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 16)
        Me.Label3.TabIndex = 41
        Me.Label3.Text = "User:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Location = New System.Drawing.Point(6, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 16)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "URL Console:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Location = New System.Drawing.Point(6, 210)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(149, 16)
        Me.Label1.TabIndex = 39
        Me.Label1.Text = "Gruppo Nuovi Iscritti:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label19.Location = New System.Drawing.Point(6, 121)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(136, 16)
        Me.Label19.TabIndex = 38
        Me.Label19.Text = "Nome Lista Console"
        '
        'CmbGroups
        '
        Me.CmbGroups.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbGroups.FormattingEnabled = True
        Me.CmbGroups.Location = New System.Drawing.Point(151, 239)
        Me.CmbGroups.Name = "CmbGroups"
        Me.CmbGroups.Size = New System.Drawing.Size(309, 21)
        Me.CmbGroups.TabIndex = 55
        '
        'TxtIDGroup
        '
        Me.TxtIDGroup.Location = New System.Drawing.Point(466, 237)
        Me.TxtIDGroup.Name = "TxtIDGroup"
        Me.TxtIDGroup.Size = New System.Drawing.Size(41, 23)
        Me.TxtIDGroup.TabIndex = 56
        '
        'BtnRecipientsSelectGroups
        '
        Me.BtnRecipientsSelectGroups.Location = New System.Drawing.Point(524, 237)
        Me.BtnRecipientsSelectGroups.Name = "BtnRecipientsSelectGroups"
        Me.BtnRecipientsSelectGroups.Size = New System.Drawing.Size(191, 23)
        Me.BtnRecipientsSelectGroups.TabIndex = 57
        Me.BtnRecipientsSelectGroups.Text = "Elenco Destinatari"
        Me.BtnRecipientsSelectGroups.UseVisualStyleBackColor = True
        '
        'CmbRecipientsGroup
        '
        Me.CmbRecipientsGroup.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbRecipientsGroup.FormattingEnabled = True
        Me.CmbRecipientsGroup.Location = New System.Drawing.Point(524, 292)
        Me.CmbRecipientsGroup.Name = "CmbRecipientsGroup"
        Me.CmbRecipientsGroup.Size = New System.Drawing.Size(309, 21)
        Me.CmbRecipientsGroup.TabIndex = 59
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label7.Location = New System.Drawing.Point(547, 273)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(127, 16)
        Me.Label7.TabIndex = 58
        Me.Label7.Text = "Elenco Destinatari"
        '
        'FrmImportNewContact
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(936, 558)
        Me.Controls.Add(Me.GBParameters)
        Me.Name = "FrmImportNewContact"
        Me.Text = "Importazione nuovi iscritti da Mailing"
        Me.GBParameters.ResumeLayout(False)
        Me.GBParameters.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GBParameters As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TxtIDListLite As System.Windows.Forms.TextBox
    Friend WithEvents TxtGroupNewRecipientLite As System.Windows.Forms.TextBox
    Friend WithEvents TxtNameListLite As System.Windows.Forms.TextBox
    Friend WithEvents TxtPswConsoleLite As System.Windows.Forms.TextBox
    Friend WithEvents TxtUserConsoleLite As System.Windows.Forms.TextBox
    Friend WithEvents TxtUrlConsoleLite As System.Windows.Forms.TextBox
    Friend WithEvents BtnAccess As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LblToken As System.Windows.Forms.Label
    Friend WithEvents TxtIDAzienda As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CmbConsoleLists As System.Windows.Forms.ComboBox
    Friend WithEvents CmbGroups As System.Windows.Forms.ComboBox
    Friend WithEvents TxtIDGroup As System.Windows.Forms.TextBox
    Friend WithEvents CmbRecipientsGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents BtnRecipientsSelectGroups As System.Windows.Forms.Button
End Class
