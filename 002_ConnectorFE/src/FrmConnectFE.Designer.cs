namespace ConnectorFE
{
    partial class FrmConnectFE
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmConnectFE));
            this.btnExtractFE = new System.Windows.Forms.Button();
            this.btnAskState = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.lblNextTimeId = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnExtractFE
            // 
            this.btnExtractFE.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnExtractFE.Location = new System.Drawing.Point(12, 12);
            this.btnExtractFE.Name = "btnExtractFE";
            this.btnExtractFE.Size = new System.Drawing.Size(106, 23);
            this.btnExtractFE.TabIndex = 0;
            this.btnExtractFE.Text = "Export Doc. Attivi";
            this.btnExtractFE.UseVisualStyleBackColor = true;
            this.btnExtractFE.Click += new System.EventHandler(this.btnExtractFE_Click);
            // 
            // btnAskState
            // 
            this.btnAskState.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAskState.Location = new System.Drawing.Point(12, 46);
            this.btnAskState.Name = "btnAskState";
            this.btnAskState.Size = new System.Drawing.Size(106, 44);
            this.btnAskState.TabIndex = 2;
            this.btnAskState.Text = "Verifica Stato - Import Doc. Passivi";
            this.btnAskState.UseVisualStyleBackColor = true;
            this.btnAskState.Click += new System.EventHandler(this.btnAskState_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(141, 52);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(68, 14);
            this.label1.TabIndex = 4;
            this.label1.Text = "BookmarkID";
            // 
            // lblNextTimeId
            // 
            this.lblNextTimeId.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNextTimeId.Location = new System.Drawing.Point(141, 70);
            this.lblNextTimeId.Name = "lblNextTimeId";
            this.lblNextTimeId.Size = new System.Drawing.Size(68, 14);
            this.lblNextTimeId.TabIndex = 5;
            this.lblNextTimeId.Text = "<...0...>";
            this.lblNextTimeId.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // FrmConnectFE
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(256, 102);
            this.Controls.Add(this.lblNextTimeId);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnAskState);
            this.Controls.Add(this.btnExtractFE);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "FrmConnectFE";
            this.ShowInTaskbar = false;
            this.Text = "Connettore Fatt. Elett.";
            this.Load += new System.EventHandler(this.FrmConnectFE_Load);
            this.Resize += new System.EventHandler(this.FrmConnectFE_Resize);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btnExtractFE;
        private System.Windows.Forms.Button btnAskState;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblNextTimeId;
    }
}
