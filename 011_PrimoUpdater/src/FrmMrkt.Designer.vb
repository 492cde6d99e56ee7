<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMrkt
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
        Me.components = New System.ComponentModel.Container()
        Me.PictMkt = New System.Windows.Forms.PictureBox()
        Me.PanelBotton = New System.Windows.Forms.Panel()
        Me.TimerImageShow = New System.Windows.Forms.Timer(Me.components)
        Me.LblPause = New System.Windows.Forms.Label()
        Me.PanelViewImage = New System.Windows.Forms.Panel()
        Me.LblViewImage = New System.Windows.Forms.Label()
        Me.ChkViewImage = New System.Windows.Forms.CheckBox()
        CType(Me.PictMkt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelViewImage.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictMkt
        '
        Me.PictMkt.Location = New System.Drawing.Point(0, 0)
        Me.PictMkt.Name = "PictMkt"
        Me.PictMkt.Size = New System.Drawing.Size(647, 526)
        Me.PictMkt.TabIndex = 23
        Me.PictMkt.TabStop = False
        '
        'PanelBotton
        '
        Me.PanelBotton.BackColor = System.Drawing.Color.Transparent
        Me.PanelBotton.Location = New System.Drawing.Point(0, 488)
        Me.PanelBotton.Name = "PanelBotton"
        Me.PanelBotton.Size = New System.Drawing.Size(647, 35)
        Me.PanelBotton.TabIndex = 27
        '
        'TimerImageShow
        '
        Me.TimerImageShow.Interval = 3000
        '
        'LblPause
        '
        Me.LblPause.AutoSize = True
        Me.LblPause.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.LblPause.Font = New System.Drawing.Font("Arial Narrow", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPause.Location = New System.Drawing.Point(12, 9)
        Me.LblPause.Name = "LblPause"
        Me.LblPause.Size = New System.Drawing.Size(38, 16)
        Me.LblPause.TabIndex = 28
        Me.LblPause.Text = "Pausa"
        Me.LblPause.Visible = False
        '
        'PanelViewImage
        '
        Me.PanelViewImage.BackColor = System.Drawing.Color.Transparent
        Me.PanelViewImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PanelViewImage.Controls.Add(Me.LblViewImage)
        Me.PanelViewImage.Controls.Add(Me.ChkViewImage)
        Me.PanelViewImage.Location = New System.Drawing.Point(214, 384)
        Me.PanelViewImage.Name = "PanelViewImage"
        Me.PanelViewImage.Size = New System.Drawing.Size(74, 17)
        Me.PanelViewImage.TabIndex = 31
        '
        'LblViewImage
        '
        Me.LblViewImage.AutoSize = True
        Me.LblViewImage.BackColor = System.Drawing.Color.Transparent
        Me.LblViewImage.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblViewImage.Location = New System.Drawing.Point(12, 2)
        Me.LblViewImage.Name = "LblViewImage"
        Me.LblViewImage.Size = New System.Drawing.Size(58, 13)
        Me.LblViewImage.TabIndex = 33
        Me.LblViewImage.Text = "Nascondi"
        '
        'ChkViewImage
        '
        Me.ChkViewImage.AutoSize = True
        Me.ChkViewImage.BackColor = System.Drawing.Color.Transparent
        Me.ChkViewImage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ChkViewImage.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkViewImage.Location = New System.Drawing.Point(1, 3)
        Me.ChkViewImage.Name = "ChkViewImage"
        Me.ChkViewImage.Size = New System.Drawing.Size(12, 11)
        Me.ChkViewImage.TabIndex = 32
        Me.ChkViewImage.UseVisualStyleBackColor = False
        '
        'FrmMrkt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ClientSize = New System.Drawing.Size(647, 526)
        Me.Controls.Add(Me.PanelViewImage)
        Me.Controls.Add(Me.LblPause)
        Me.Controls.Add(Me.PanelBotton)
        Me.Controls.Add(Me.PictMkt)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FrmMrkt"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        CType(Me.PictMkt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelViewImage.ResumeLayout(False)
        Me.PanelViewImage.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictMkt As System.Windows.Forms.PictureBox
    Friend WithEvents PanelBotton As System.Windows.Forms.Panel
    Friend WithEvents TimerImageShow As System.Windows.Forms.Timer
    Friend WithEvents LblPause As System.Windows.Forms.Label
    Friend WithEvents PanelViewImage As System.Windows.Forms.Panel
    Friend WithEvents LblViewImage As System.Windows.Forms.Label
    Friend WithEvents ChkViewImage As System.Windows.Forms.CheckBox
End Class
