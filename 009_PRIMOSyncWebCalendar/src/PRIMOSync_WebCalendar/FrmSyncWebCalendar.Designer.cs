using System.Drawing;
using System.Windows.Forms;

namespace PRIMOSync_WebCalendar
{
    partial class FrmSyncWebCalendar
    {
        private System.ComponentModel.IContainer components = null;
        #region Form-Level Vars
        // - none
        #endregion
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmSyncWebCalendar));
            this.txtConnessione = new System.Windows.Forms.TextBox();
            this.txtEnv_Url = new System.Windows.Forms.TextBox();
            this.btnSyncroOperator = new System.Windows.Forms.Button();
            this.btnSyncroAddCompanyInfo = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnMinimize = new System.Windows.Forms.Button();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.label8 = new System.Windows.Forms.Label();
            this.btnClose = new System.Windows.Forms.Button();
            this.lblParamConfig = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.lblEnv_Url = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.panelMainMenu = new System.Windows.Forms.Panel();
            this.lblSyncEventi = new System.Windows.Forms.Label();
            this.picEventi = new System.Windows.Forms.PictureBox();
            this.lblLineDown = new System.Windows.Forms.Label();
            this.lblLineUp = new System.Windows.Forms.Label();
            this.picExpandMenu = new System.Windows.Forms.PictureBox();
            this.lblSyncClienti = new System.Windows.Forms.Label();
            this.picClienti = new System.Windows.Forms.PictureBox();
            this.lblSyncTrattamenti = new System.Windows.Forms.Label();
            this.picTrattamenti = new System.Windows.Forms.PictureBox();
            this.lblSyncRisorse = new System.Windows.Forms.Label();
            this.picRisorse = new System.Windows.Forms.PictureBox();
            this.lblSyncOperatori = new System.Windows.Forms.Label();
            this.picOperatori = new System.Windows.Forms.PictureBox();
            this.lblSyncAzienda1 = new System.Windows.Forms.Label();
            this.lblSyncAzienda = new System.Windows.Forms.Label();
            this.picAzienda = new System.Windows.Forms.PictureBox();
            this.panel4 = new System.Windows.Forms.Panel();
            this.picLogFile = new System.Windows.Forms.PictureBox();
            this.btnSyncro = new System.Windows.Forms.Button();
            this.btnSyncroRisorse = new System.Windows.Forms.Button();
            this.btnSyncroCustomer = new System.Windows.Forms.Button();
            this.btnSyncroTreatment = new System.Windows.Forms.Button();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.btnSyncroEvent = new System.Windows.Forms.Button();
            this.panel5 = new System.Windows.Forms.Panel();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.parametriToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.timerToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.sommarioToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.indiceToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cercaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.informazionisuToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.personalizzaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.opzioniToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.annullaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ripristinaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.selezionatuttoToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.salvaconnomeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.esciToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.panelSettings = new System.Windows.Forms.Panel();
            this.picSaveSettings = new System.Windows.Forms.PictureBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txtTimerEvents = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.txtTimerAnag = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.tagliaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copiaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.incollaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.nuovoToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.apriToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.salvaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.stampaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.anteprimadistampaToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.txtLogText = new System.Windows.Forms.TextBox();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            this.panel2.SuspendLayout();
            this.panelMainMenu.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picEventi)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picExpandMenu)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picClienti)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picTrattamenti)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picRisorse)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picOperatori)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picAzienda)).BeginInit();
            this.panel4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picLogFile)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            this.panel5.SuspendLayout();
            this.menuStrip1.SuspendLayout();
            this.panelSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picSaveSettings)).BeginInit();
            this.SuspendLayout();
            // 
            // txtConnessione
            // 
            this.txtConnessione.Font = new System.Drawing.Font("Candara", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtConnessione.Location = new System.Drawing.Point(329, 382);
            this.txtConnessione.Name = "txtConnessione";
            this.txtConnessione.Size = new System.Drawing.Size(71, 21);
            this.txtConnessione.TabIndex = 13;
            this.txtConnessione.Visible = false;
            // 
            // txtEnv_Url
            // 
            this.txtEnv_Url.Font = new System.Drawing.Font("Candara", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtEnv_Url.Location = new System.Drawing.Point(329, 409);
            this.txtEnv_Url.Name = "txtEnv_Url";
            this.txtEnv_Url.Size = new System.Drawing.Size(71, 21);
            this.txtEnv_Url.TabIndex = 17;
            this.txtEnv_Url.Visible = false;
            // 
            // btnSyncroOperator
            // 
            this.btnSyncroOperator.BackColor = System.Drawing.Color.Bisque;
            this.btnSyncroOperator.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSyncroOperator.Location = new System.Drawing.Point(9, 184);
            this.btnSyncroOperator.Name = "btnSyncroOperator";
            this.btnSyncroOperator.Size = new System.Drawing.Size(75, 26);
            this.btnSyncroOperator.TabIndex = 24;
            this.btnSyncroOperator.Text = "Operatori";
            this.btnSyncroOperator.UseVisualStyleBackColor = false;
            this.btnSyncroOperator.Visible = false;
            this.btnSyncroOperator.Click += new System.EventHandler(this.btnSyncroOperator_Click);
            // 
            // btnSyncroAddCompanyInfo
            // 
            this.btnSyncroAddCompanyInfo.BackColor = System.Drawing.Color.Bisque;
            this.btnSyncroAddCompanyInfo.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSyncroAddCompanyInfo.Location = new System.Drawing.Point(9, 205);
            this.btnSyncroAddCompanyInfo.Name = "btnSyncroAddCompanyInfo";
            this.btnSyncroAddCompanyInfo.Size = new System.Drawing.Size(73, 31);
            this.btnSyncroAddCompanyInfo.TabIndex = 29;
            this.btnSyncroAddCompanyInfo.Text = "Azienda (Worktime - Planning)";
            this.btnSyncroAddCompanyInfo.UseVisualStyleBackColor = false;
            this.btnSyncroAddCompanyInfo.Visible = false;
            this.btnSyncroAddCompanyInfo.Click += new System.EventHandler(this.btnSyncroAddCompanyInfo_Click);
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(128)))), ((int)(((byte)(0)))));
            this.panel1.Controls.Add(this.btnMinimize);
            this.panel1.Controls.Add(this.pictureBox3);
            this.panel1.Controls.Add(this.label8);
            this.panel1.Controls.Add(this.btnClose);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(477, 57);
            this.panel1.TabIndex = 30;
            this.panel1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.panel1_MouseDown);
            this.panel1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.panel1_MouseMove);
            this.panel1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.panel1_MouseUp);
            // 
            // btnMinimize
            // 
            this.btnMinimize.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(128)))), ((int)(((byte)(0)))));
            this.btnMinimize.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.btnMinimize.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnMinimize.Font = new System.Drawing.Font("Candara", 18F, System.Drawing.FontStyle.Bold);
            this.btnMinimize.Image = global::PRIMOGetWeb.Properties.Resources.icons8_minimize_window_24;
            this.btnMinimize.Location = new System.Drawing.Point(394, 14);
            this.btnMinimize.Name = "btnMinimize";
            this.btnMinimize.Size = new System.Drawing.Size(30, 30);
            this.btnMinimize.TabIndex = 41;
            this.btnMinimize.UseVisualStyleBackColor = false;
            this.btnMinimize.Click += new System.EventHandler(this.btnMinimize_Click);
            // 
            // pictureBox3
            // 
            this.pictureBox3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(128)))), ((int)(((byte)(0)))));
            this.pictureBox3.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox3.Image")));
            this.pictureBox3.InitialImage = ((System.Drawing.Image)(resources.GetObject("pictureBox3.InitialImage")));
            this.pictureBox3.Location = new System.Drawing.Point(10, 4);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(50, 50);
            this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 40;
            this.pictureBox3.TabStop = false;
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Font = new System.Drawing.Font("Candara", 18F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label8.Location = new System.Drawing.Point(111, 14);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(235, 29);
            this.label8.TabIndex = 20;
            this.label8.Text = "PRIMO - Get Web Info";
            this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // btnClose
            // 
            this.btnClose.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(128)))), ((int)(((byte)(0)))));
            this.btnClose.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnClose.Font = new System.Drawing.Font("Candara", 18F, System.Drawing.FontStyle.Bold);
            this.btnClose.Image = global::PRIMOGetWeb.Properties.Resources.icons8_close_window_24;
            this.btnClose.Location = new System.Drawing.Point(430, 14);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(30, 30);
            this.btnClose.TabIndex = 33;
            this.btnClose.UseVisualStyleBackColor = false;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // lblParamConfig
            // 
            this.lblParamConfig.AutoSize = true;
            this.lblParamConfig.Font = new System.Drawing.Font("Candara", 7F, System.Drawing.FontStyle.Bold);
            this.lblParamConfig.Location = new System.Drawing.Point(6, 3);
            this.lblParamConfig.Name = "lblParamConfig";
            this.lblParamConfig.Size = new System.Drawing.Size(24, 13);
            this.lblParamConfig.TabIndex = 31;
            this.lblParamConfig.Text = "(...)";
            // 
            // panel2
            // 
            this.panel2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.panel2.Controls.Add(this.lblEnv_Url);
            this.panel2.Controls.Add(this.label1);
            this.panel2.Controls.Add(this.lblParamConfig);
            this.panel2.Location = new System.Drawing.Point(10, 57);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(483, 65);
            this.panel2.TabIndex = 32;
            // 
            // lblEnv_Url
            // 
            this.lblEnv_Url.AutoSize = true;
            this.lblEnv_Url.Font = new System.Drawing.Font("Candara", 7F, System.Drawing.FontStyle.Bold);
            this.lblEnv_Url.ForeColor = System.Drawing.Color.Gray;
            this.lblEnv_Url.Location = new System.Drawing.Point(6, 40);
            this.lblEnv_Url.Name = "lblEnv_Url";
            this.lblEnv_Url.Size = new System.Drawing.Size(24, 13);
            this.lblEnv_Url.TabIndex = 37;
            this.lblEnv_Url.Text = "(...)";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Candara", 7F);
            this.label1.ForeColor = System.Drawing.Color.Gray;
            this.label1.Location = new System.Drawing.Point(6, 27);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(94, 13);
            this.label1.TabIndex = 36;
            this.label1.Text = "ENVIRONMENT URL";
            // 
            // panelMainMenu
            // 
            this.panelMainMenu.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.panelMainMenu.Controls.Add(this.lblSyncEventi);
            this.panelMainMenu.Controls.Add(this.picEventi);
            this.panelMainMenu.Controls.Add(this.lblLineDown);
            this.panelMainMenu.Controls.Add(this.lblLineUp);
            this.panelMainMenu.Controls.Add(this.picExpandMenu);
            this.panelMainMenu.Controls.Add(this.lblSyncClienti);
            this.panelMainMenu.Controls.Add(this.picClienti);
            this.panelMainMenu.Controls.Add(this.lblSyncTrattamenti);
            this.panelMainMenu.Controls.Add(this.picTrattamenti);
            this.panelMainMenu.Controls.Add(this.lblSyncRisorse);
            this.panelMainMenu.Controls.Add(this.picRisorse);
            this.panelMainMenu.Controls.Add(this.lblSyncOperatori);
            this.panelMainMenu.Controls.Add(this.picOperatori);
            this.panelMainMenu.Controls.Add(this.lblSyncAzienda1);
            this.panelMainMenu.Controls.Add(this.lblSyncAzienda);
            this.panelMainMenu.Controls.Add(this.picAzienda);
            this.panelMainMenu.Dock = System.Windows.Forms.DockStyle.Left;
            this.panelMainMenu.Location = new System.Drawing.Point(0, 57);
            this.panelMainMenu.Name = "panelMainMenu";
            this.panelMainMenu.Size = new System.Drawing.Size(10, 408);
            this.panelMainMenu.TabIndex = 34;
            // 
            // lblSyncEventi
            // 
            this.lblSyncEventi.AutoSize = true;
            this.lblSyncEventi.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSyncEventi.Location = new System.Drawing.Point(80, 408);
            this.lblSyncEventi.Name = "lblSyncEventi";
            this.lblSyncEventi.Size = new System.Drawing.Size(39, 14);
            this.lblSyncEventi.TabIndex = 56;
            this.lblSyncEventi.Text = "Eventi";
            this.lblSyncEventi.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // picEventi
            // 
            this.picEventi.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.picEventi.Image = global::PRIMOGetWeb.Properties.Resources.Events_black;
            this.picEventi.Location = new System.Drawing.Point(25, 394);
            this.picEventi.Name = "picEventi";
            this.picEventi.Size = new System.Drawing.Size(35, 35);
            this.picEventi.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picEventi.TabIndex = 55;
            this.picEventi.TabStop = false;
            // 
            // lblLineDown
            // 
            this.lblLineDown.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblLineDown.Location = new System.Drawing.Point(8, 366);
            this.lblLineDown.Name = "lblLineDown";
            this.lblLineDown.Size = new System.Drawing.Size(150, 2);
            this.lblLineDown.TabIndex = 54;
            // 
            // lblLineUp
            // 
            this.lblLineUp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblLineUp.Location = new System.Drawing.Point(8, 65);
            this.lblLineUp.Name = "lblLineUp";
            this.lblLineUp.Size = new System.Drawing.Size(150, 2);
            this.lblLineUp.TabIndex = 53;
            // 
            // picExpandMenu
            // 
            this.picExpandMenu.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.picExpandMenu.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.picExpandMenu.Image = global::PRIMOGetWeb.Properties.Resources.Main_Menu;
            this.picExpandMenu.Location = new System.Drawing.Point(25, 15);
            this.picExpandMenu.Name = "picExpandMenu";
            this.picExpandMenu.Size = new System.Drawing.Size(35, 35);
            this.picExpandMenu.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picExpandMenu.TabIndex = 52;
            this.picExpandMenu.TabStop = false;
            this.picExpandMenu.Click += new System.EventHandler(this.picExpandMenu_Click);
            // 
            // lblSyncClienti
            // 
            this.lblSyncClienti.AutoSize = true;
            this.lblSyncClienti.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Bold);
            this.lblSyncClienti.Location = new System.Drawing.Point(80, 311);
            this.lblSyncClienti.Name = "lblSyncClienti";
            this.lblSyncClienti.Size = new System.Drawing.Size(40, 14);
            this.lblSyncClienti.TabIndex = 51;
            this.lblSyncClienti.Text = "Clienti";
            this.lblSyncClienti.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // picClienti
            // 
            this.picClienti.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.picClienti.Image = global::PRIMOGetWeb.Properties.Resources.customers;
            this.picClienti.Location = new System.Drawing.Point(25, 302);
            this.picClienti.Name = "picClienti";
            this.picClienti.Size = new System.Drawing.Size(35, 35);
            this.picClienti.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picClienti.TabIndex = 50;
            this.picClienti.TabStop = false;
            this.picClienti.Click += new System.EventHandler(this.picClienti_Click);
            // 
            // lblSyncTrattamenti
            // 
            this.lblSyncTrattamenti.AutoSize = true;
            this.lblSyncTrattamenti.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Bold);
            this.lblSyncTrattamenti.Location = new System.Drawing.Point(80, 261);
            this.lblSyncTrattamenti.Name = "lblSyncTrattamenti";
            this.lblSyncTrattamenti.Size = new System.Drawing.Size(68, 14);
            this.lblSyncTrattamenti.TabIndex = 49;
            this.lblSyncTrattamenti.Text = "Trattamenti";
            this.lblSyncTrattamenti.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // picTrattamenti
            // 
            this.picTrattamenti.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.picTrattamenti.Image = global::PRIMOGetWeb.Properties.Resources.trattamenti;
            this.picTrattamenti.Location = new System.Drawing.Point(25, 251);
            this.picTrattamenti.Name = "picTrattamenti";
            this.picTrattamenti.Size = new System.Drawing.Size(35, 35);
            this.picTrattamenti.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picTrattamenti.TabIndex = 48;
            this.picTrattamenti.TabStop = false;
            this.picTrattamenti.Click += new System.EventHandler(this.picTrattamenti_Click);
            // 
            // lblSyncRisorse
            // 
            this.lblSyncRisorse.AutoSize = true;
            this.lblSyncRisorse.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Bold);
            this.lblSyncRisorse.Location = new System.Drawing.Point(80, 212);
            this.lblSyncRisorse.Name = "lblSyncRisorse";
            this.lblSyncRisorse.Size = new System.Drawing.Size(45, 14);
            this.lblSyncRisorse.TabIndex = 47;
            this.lblSyncRisorse.Text = "Risorse";
            this.lblSyncRisorse.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // picRisorse
            // 
            this.picRisorse.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.picRisorse.Image = global::PRIMOGetWeb.Properties.Resources.Risorse;
            this.picRisorse.Location = new System.Drawing.Point(25, 201);
            this.picRisorse.Name = "picRisorse";
            this.picRisorse.Size = new System.Drawing.Size(35, 35);
            this.picRisorse.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picRisorse.TabIndex = 46;
            this.picRisorse.TabStop = false;
            this.picRisorse.Click += new System.EventHandler(this.picRisorse_Click);
            // 
            // lblSyncOperatori
            // 
            this.lblSyncOperatori.AutoSize = true;
            this.lblSyncOperatori.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Bold);
            this.lblSyncOperatori.Location = new System.Drawing.Point(80, 160);
            this.lblSyncOperatori.Name = "lblSyncOperatori";
            this.lblSyncOperatori.Size = new System.Drawing.Size(58, 14);
            this.lblSyncOperatori.TabIndex = 45;
            this.lblSyncOperatori.Text = "Operatori";
            this.lblSyncOperatori.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // picOperatori
            // 
            this.picOperatori.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.picOperatori.Image = global::PRIMOGetWeb.Properties.Resources.Operatori;
            this.picOperatori.Location = new System.Drawing.Point(25, 148);
            this.picOperatori.Name = "picOperatori";
            this.picOperatori.Size = new System.Drawing.Size(35, 35);
            this.picOperatori.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picOperatori.TabIndex = 44;
            this.picOperatori.TabStop = false;
            this.picOperatori.Click += new System.EventHandler(this.picOperatori_Click);
            // 
            // lblSyncAzienda1
            // 
            this.lblSyncAzienda1.AutoSize = true;
            this.lblSyncAzienda1.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSyncAzienda1.Location = new System.Drawing.Point(77, 116);
            this.lblSyncAzienda1.Name = "lblSyncAzienda1";
            this.lblSyncAzienda1.Size = new System.Drawing.Size(70, 14);
            this.lblSyncAzienda1.TabIndex = 43;
            this.lblSyncAzienda1.Text = " (Worktime)";
            this.lblSyncAzienda1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblSyncAzienda
            // 
            this.lblSyncAzienda.AutoSize = true;
            this.lblSyncAzienda.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Bold);
            this.lblSyncAzienda.Location = new System.Drawing.Point(80, 98);
            this.lblSyncAzienda.Name = "lblSyncAzienda";
            this.lblSyncAzienda.Size = new System.Drawing.Size(49, 14);
            this.lblSyncAzienda.TabIndex = 41;
            this.lblSyncAzienda.Text = "Azienda";
            this.lblSyncAzienda.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // picAzienda
            // 
            this.picAzienda.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.picAzienda.Image = global::PRIMOGetWeb.Properties.Resources.Company;
            this.picAzienda.Location = new System.Drawing.Point(25, 95);
            this.picAzienda.Name = "picAzienda";
            this.picAzienda.Size = new System.Drawing.Size(35, 35);
            this.picAzienda.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picAzienda.TabIndex = 40;
            this.picAzienda.TabStop = false;
            this.picAzienda.Click += new System.EventHandler(this.picAzienda_Click);
            // 
            // panel4
            // 
            this.panel4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.panel4.Controls.Add(this.picLogFile);
            this.panel4.Controls.Add(this.btnSyncro);
            this.panel4.Controls.Add(this.btnSyncroRisorse);
            this.panel4.Controls.Add(this.btnSyncroCustomer);
            this.panel4.Controls.Add(this.btnSyncroTreatment);
            this.panel4.Controls.Add(this.pictureBox2);
            this.panel4.Controls.Add(this.btnSyncroEvent);
            this.panel4.Controls.Add(this.btnSyncroAddCompanyInfo);
            this.panel4.Controls.Add(this.btnSyncroOperator);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Right;
            this.panel4.Location = new System.Drawing.Point(400, 57);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(77, 408);
            this.panel4.TabIndex = 33;
            // 
            // picLogFile
            // 
            this.picLogFile.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.picLogFile.Image = global::PRIMOGetWeb.Properties.Resources.log_file_format;
            this.picLogFile.Location = new System.Drawing.Point(21, 84);
            this.picLogFile.Name = "picLogFile";
            this.picLogFile.Size = new System.Drawing.Size(35, 35);
            this.picLogFile.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picLogFile.TabIndex = 50;
            this.picLogFile.TabStop = false;
            this.picLogFile.Click += new System.EventHandler(this.picLogFile_Click);
            // 
            // btnSyncro
            // 
            this.btnSyncro.Font = new System.Drawing.Font("Century Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSyncro.Image = global::PRIMOGetWeb.Properties.Resources.synchronize1;
            this.btnSyncro.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnSyncro.Location = new System.Drawing.Point(21, 302);
            this.btnSyncro.Name = "btnSyncro";
            this.btnSyncro.Size = new System.Drawing.Size(58, 58);
            this.btnSyncro.TabIndex = 48;
            this.btnSyncro.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnSyncro.UseVisualStyleBackColor = true;
            this.btnSyncro.Visible = false;
            // 
            // btnSyncroRisorse
            // 
            this.btnSyncroRisorse.BackColor = System.Drawing.Color.Bisque;
            this.btnSyncroRisorse.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSyncroRisorse.Location = new System.Drawing.Point(3, 137);
            this.btnSyncroRisorse.Name = "btnSyncroRisorse";
            this.btnSyncroRisorse.Size = new System.Drawing.Size(75, 28);
            this.btnSyncroRisorse.TabIndex = 45;
            this.btnSyncroRisorse.Text = "Risorse";
            this.btnSyncroRisorse.UseVisualStyleBackColor = false;
            this.btnSyncroRisorse.Visible = false;
            // 
            // btnSyncroCustomer
            // 
            this.btnSyncroCustomer.BackColor = System.Drawing.Color.Bisque;
            this.btnSyncroCustomer.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSyncroCustomer.Location = new System.Drawing.Point(11, 236);
            this.btnSyncroCustomer.Name = "btnSyncroCustomer";
            this.btnSyncroCustomer.Size = new System.Drawing.Size(75, 39);
            this.btnSyncroCustomer.TabIndex = 46;
            this.btnSyncroCustomer.Text = "Clienti / Aziende";
            this.btnSyncroCustomer.UseVisualStyleBackColor = false;
            this.btnSyncroCustomer.Visible = false;
            // 
            // btnSyncroTreatment
            // 
            this.btnSyncroTreatment.BackColor = System.Drawing.Color.Bisque;
            this.btnSyncroTreatment.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSyncroTreatment.Location = new System.Drawing.Point(21, 251);
            this.btnSyncroTreatment.Name = "btnSyncroTreatment";
            this.btnSyncroTreatment.Size = new System.Drawing.Size(63, 39);
            this.btnSyncroTreatment.TabIndex = 47;
            this.btnSyncroTreatment.Text = "Servizi / Trattamenti";
            this.btnSyncroTreatment.UseVisualStyleBackColor = false;
            this.btnSyncroTreatment.Visible = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.pictureBox2.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox2.Image")));
            this.pictureBox2.InitialImage = ((System.Drawing.Image)(resources.GetObject("pictureBox2.InitialImage")));
            this.pictureBox2.Location = new System.Drawing.Point(11, 334);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(55, 55);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 44;
            this.pictureBox2.TabStop = false;
            // 
            // btnSyncroEvent
            // 
            this.btnSyncroEvent.BackColor = System.Drawing.Color.Bisque;
            this.btnSyncroEvent.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSyncroEvent.Location = new System.Drawing.Point(11, 160);
            this.btnSyncroEvent.Name = "btnSyncroEvent";
            this.btnSyncroEvent.Size = new System.Drawing.Size(68, 32);
            this.btnSyncroEvent.TabIndex = 29;
            this.btnSyncroEvent.Text = "Eventi";
            this.btnSyncroEvent.UseVisualStyleBackColor = false;
            this.btnSyncroEvent.Visible = false;
            this.btnSyncroEvent.Click += new System.EventHandler(this.btnSyncroEvent_Click);
            // 
            // panel5
            // 
            this.panel5.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.panel5.Controls.Add(this.menuStrip1);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel5.Location = new System.Drawing.Point(10, 436);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(390, 29);
            this.panel5.TabIndex = 33;
            // 
            // menuStrip1
            // 
            this.menuStrip1.Font = new System.Drawing.Font("Candara", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.menuStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible;
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.parametriToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(390, 25);
            this.menuStrip1.TabIndex = 41;
            this.menuStrip1.Text = "Parametri";
            // 
            // parametriToolStripMenuItem
            // 
            this.parametriToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.timerToolStripMenuItem});
            this.parametriToolStripMenuItem.Font = new System.Drawing.Font("Candara", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.parametriToolStripMenuItem.Image = global::PRIMOGetWeb.Properties.Resources.settings;
            this.parametriToolStripMenuItem.Name = "parametriToolStripMenuItem";
            this.parametriToolStripMenuItem.Size = new System.Drawing.Size(94, 21);
            this.parametriToolStripMenuItem.Text = "Parametri";
            // 
            // timerToolStripMenuItem
            // 
            this.timerToolStripMenuItem.Name = "timerToolStripMenuItem";
            this.timerToolStripMenuItem.Size = new System.Drawing.Size(109, 22);
            this.timerToolStripMenuItem.Text = "Timer";
            this.timerToolStripMenuItem.Click += new System.EventHandler(this.timerToolStripMenuItem_Click);
            // 
            // sommarioToolStripMenuItem
            // 
            this.sommarioToolStripMenuItem.Name = "sommarioToolStripMenuItem";
            this.sommarioToolStripMenuItem.Size = new System.Drawing.Size(165, 22);
            this.sommarioToolStripMenuItem.Text = "&Sommario";
            // 
            // indiceToolStripMenuItem
            // 
            this.indiceToolStripMenuItem.Name = "indiceToolStripMenuItem";
            this.indiceToolStripMenuItem.Size = new System.Drawing.Size(165, 22);
            this.indiceToolStripMenuItem.Text = "&Indice";
            // 
            // cercaToolStripMenuItem
            // 
            this.cercaToolStripMenuItem.Name = "cercaToolStripMenuItem";
            this.cercaToolStripMenuItem.Size = new System.Drawing.Size(165, 22);
            this.cercaToolStripMenuItem.Text = "&Cerca";
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(162, 6);
            // 
            // informazionisuToolStripMenuItem
            // 
            this.informazionisuToolStripMenuItem.Name = "informazionisuToolStripMenuItem";
            this.informazionisuToolStripMenuItem.Size = new System.Drawing.Size(165, 22);
            this.informazionisuToolStripMenuItem.Text = "&Informazioni su...";
            // 
            // personalizzaToolStripMenuItem
            // 
            this.personalizzaToolStripMenuItem.Name = "personalizzaToolStripMenuItem";
            this.personalizzaToolStripMenuItem.Size = new System.Drawing.Size(138, 22);
            this.personalizzaToolStripMenuItem.Text = "&Personalizza";
            // 
            // opzioniToolStripMenuItem
            // 
            this.opzioniToolStripMenuItem.Name = "opzioniToolStripMenuItem";
            this.opzioniToolStripMenuItem.Size = new System.Drawing.Size(138, 22);
            this.opzioniToolStripMenuItem.Text = "&Opzioni";
            // 
            // annullaToolStripMenuItem
            // 
            this.annullaToolStripMenuItem.Name = "annullaToolStripMenuItem";
            this.annullaToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Z)));
            this.annullaToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
            this.annullaToolStripMenuItem.Text = "&Annulla";
            // 
            // ripristinaToolStripMenuItem
            // 
            this.ripristinaToolStripMenuItem.Name = "ripristinaToolStripMenuItem";
            this.ripristinaToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Y)));
            this.ripristinaToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
            this.ripristinaToolStripMenuItem.Text = "&Ripristina";
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(170, 6);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(170, 6);
            // 
            // selezionatuttoToolStripMenuItem
            // 
            this.selezionatuttoToolStripMenuItem.Name = "selezionatuttoToolStripMenuItem";
            this.selezionatuttoToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
            this.selezionatuttoToolStripMenuItem.Text = "Seleziona &tutto";
            // 
            // toolStripSeparator
            // 
            this.toolStripSeparator.Name = "toolStripSeparator";
            this.toolStripSeparator.Size = new System.Drawing.Size(182, 6);
            // 
            // salvaconnomeToolStripMenuItem
            // 
            this.salvaconnomeToolStripMenuItem.Name = "salvaconnomeToolStripMenuItem";
            this.salvaconnomeToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
            this.salvaconnomeToolStripMenuItem.Text = "Salva &con nome";
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(182, 6);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(182, 6);
            // 
            // esciToolStripMenuItem
            // 
            this.esciToolStripMenuItem.Name = "esciToolStripMenuItem";
            this.esciToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
            this.esciToolStripMenuItem.Text = "&Esci";
            // 
            // panelSettings
            // 
            this.panelSettings.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.panelSettings.Controls.Add(this.picSaveSettings);
            this.panelSettings.Controls.Add(this.label5);
            this.panelSettings.Controls.Add(this.txtTimerEvents);
            this.panelSettings.Controls.Add(this.label3);
            this.panelSettings.Controls.Add(this.label4);
            this.panelSettings.Controls.Add(this.txtTimerAnag);
            this.panelSettings.Controls.Add(this.label2);
            this.panelSettings.Location = new System.Drawing.Point(16, 359);
            this.panelSettings.Name = "panelSettings";
            this.panelSettings.Size = new System.Drawing.Size(339, 71);
            this.panelSettings.TabIndex = 42;
            this.panelSettings.Visible = false;
            // 
            // picSaveSettings
            // 
            this.picSaveSettings.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.picSaveSettings.Image = global::PRIMOGetWeb.Properties.Resources.ok;
            this.picSaveSettings.Location = new System.Drawing.Point(290, 16);
            this.picSaveSettings.Name = "picSaveSettings";
            this.picSaveSettings.Size = new System.Drawing.Size(35, 35);
            this.picSaveSettings.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picSaveSettings.TabIndex = 51;
            this.picSaveSettings.TabStop = false;
            this.picSaveSettings.Click += new System.EventHandler(this.picSaveSettings_Click);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Font = new System.Drawing.Font("Century Gothic", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label5.Location = new System.Drawing.Point(224, 35);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(50, 16);
            this.label5.TabIndex = 47;
            this.label5.Text = "secondi";
            // 
            // txtTimerEvents
            // 
            this.txtTimerEvents.Font = new System.Drawing.Font("Century Gothic", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtTimerEvents.Location = new System.Drawing.Point(168, 32);
            this.txtTimerEvents.Name = "txtTimerEvents";
            this.txtTimerEvents.Size = new System.Drawing.Size(50, 21);
            this.txtTimerEvents.TabIndex = 46;
            this.txtTimerEvents.Text = "60";
            this.txtTimerEvents.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Century Gothic", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(176, 16);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(78, 16);
            this.label3.TabIndex = 45;
            this.label3.Text = "TIMER EVENTI";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("Century Gothic", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.Location = new System.Drawing.Point(77, 35);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(50, 16);
            this.label4.TabIndex = 44;
            this.label4.Text = "secondi";
            // 
            // txtTimerAnag
            // 
            this.txtTimerAnag.Font = new System.Drawing.Font("Century Gothic", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtTimerAnag.Location = new System.Drawing.Point(21, 32);
            this.txtTimerAnag.Name = "txtTimerAnag";
            this.txtTimerAnag.Size = new System.Drawing.Size(50, 21);
            this.txtTimerAnag.TabIndex = 43;
            this.txtTimerAnag.Text = "3600";
            this.txtTimerAnag.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtTimerAnag.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtTimerAnag_KeyPress);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Century Gothic", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(18, 16);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(120, 16);
            this.label2.TabIndex = 42;
            this.label2.Text = "TIMER ANAGRAFICHE";
            // 
            // tagliaToolStripMenuItem
            // 
            this.tagliaToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("tagliaToolStripMenuItem.Image")));
            this.tagliaToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tagliaToolStripMenuItem.Name = "tagliaToolStripMenuItem";
            this.tagliaToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.X)));
            this.tagliaToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
            this.tagliaToolStripMenuItem.Text = "&Taglia";
            // 
            // copiaToolStripMenuItem
            // 
            this.copiaToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("copiaToolStripMenuItem.Image")));
            this.copiaToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.copiaToolStripMenuItem.Name = "copiaToolStripMenuItem";
            this.copiaToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.copiaToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
            this.copiaToolStripMenuItem.Text = "&Copia";
            // 
            // incollaToolStripMenuItem
            // 
            this.incollaToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("incollaToolStripMenuItem.Image")));
            this.incollaToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.incollaToolStripMenuItem.Name = "incollaToolStripMenuItem";
            this.incollaToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V)));
            this.incollaToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
            this.incollaToolStripMenuItem.Text = "&Incolla";
            // 
            // nuovoToolStripMenuItem
            // 
            this.nuovoToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("nuovoToolStripMenuItem.Image")));
            this.nuovoToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.nuovoToolStripMenuItem.Name = "nuovoToolStripMenuItem";
            this.nuovoToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.N)));
            this.nuovoToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
            this.nuovoToolStripMenuItem.Text = "&Nuovo";
            // 
            // apriToolStripMenuItem
            // 
            this.apriToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("apriToolStripMenuItem.Image")));
            this.apriToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.apriToolStripMenuItem.Name = "apriToolStripMenuItem";
            this.apriToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.O)));
            this.apriToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
            this.apriToolStripMenuItem.Text = "&Apri";
            // 
            // salvaToolStripMenuItem
            // 
            this.salvaToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("salvaToolStripMenuItem.Image")));
            this.salvaToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.salvaToolStripMenuItem.Name = "salvaToolStripMenuItem";
            this.salvaToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.S)));
            this.salvaToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
            this.salvaToolStripMenuItem.Text = "&Salva";
            // 
            // stampaToolStripMenuItem
            // 
            this.stampaToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("stampaToolStripMenuItem.Image")));
            this.stampaToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.stampaToolStripMenuItem.Name = "stampaToolStripMenuItem";
            this.stampaToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.P)));
            this.stampaToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
            this.stampaToolStripMenuItem.Text = "&Stampa";
            // 
            // anteprimadistampaToolStripMenuItem
            // 
            this.anteprimadistampaToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("anteprimadistampaToolStripMenuItem.Image")));
            this.anteprimadistampaToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.anteprimadistampaToolStripMenuItem.Name = "anteprimadistampaToolStripMenuItem";
            this.anteprimadistampaToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
            this.anteprimadistampaToolStripMenuItem.Text = "&Anteprima di stampa";
            // 
            // txtLogText
            // 
            this.txtLogText.BackColor = System.Drawing.Color.White;
            this.txtLogText.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtLogText.Font = new System.Drawing.Font("Century Gothic", 8.25F);
            this.txtLogText.Location = new System.Drawing.Point(12, 127);
            this.txtLogText.Multiline = true;
            this.txtLogText.Name = "txtLogText";
            this.txtLogText.Size = new System.Drawing.Size(382, 226);
            this.txtLogText.TabIndex = 43;
            // 
            // FrmSyncWebCalendar
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.ClientSize = new System.Drawing.Size(477, 465);
            this.Controls.Add(this.txtLogText);
            this.Controls.Add(this.panelSettings);
            this.Controls.Add(this.panel5);
            this.Controls.Add(this.panel4);
            this.Controls.Add(this.panelMainMenu);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.txtEnv_Url);
            this.Controls.Add(this.txtConnessione);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "FrmSyncWebCalendar";
            this.ShowInTaskbar = false;
            this.Text = "Syncro WebCalendar";
            this.Load += new System.EventHandler(this.FrmSyncWebCalendar_Load);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panelMainMenu.ResumeLayout(false);
            this.panelMainMenu.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picEventi)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picExpandMenu)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picClienti)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picTrattamenti)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picRisorse)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picOperatori)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picAzienda)).EndInit();
            this.panel4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picLogFile)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            this.panel5.ResumeLayout(false);
            this.panel5.PerformLayout();
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.panelSettings.ResumeLayout(false);
            this.panelSettings.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picSaveSettings)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.Windows.Forms.TextBox txtConnessione;
        private System.Windows.Forms.TextBox txtEnv_Url;
        private System.Windows.Forms.Button btnSyncroOperator;
        private System.Windows.Forms.Button btnSyncroAddCompanyInfo;

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label lblParamConfig;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Panel panelMainMenu;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.Button btnSyncroEvent;
        private System.Windows.Forms.Label lblEnv_Url;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem parametriToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem timerToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem sommarioToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem indiceToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem cercaToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripMenuItem informazionisuToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem personalizzaToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem opzioniToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem annullaToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem ripristinaToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripMenuItem tagliaToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copiaToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem incollaToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripMenuItem selezionatuttoToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem nuovoToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem apriToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator;
        private System.Windows.Forms.ToolStripMenuItem salvaToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem salvaconnomeToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem stampaToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem anteprimadistampaToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem esciToolStripMenuItem;
        private System.Windows.Forms.PictureBox picAzienda;
        private System.Windows.Forms.Label lblSyncOperatori;

        private System.Windows.Forms.PictureBox picOperatori;
        private System.Windows.Forms.Label lblSyncAzienda1;
        private System.Windows.Forms.Label lblSyncAzienda;
        private System.Windows.Forms.Label lblSyncRisorse;
        private System.Windows.Forms.PictureBox picRisorse;
        private System.Windows.Forms.Label lblSyncTrattamenti;
        private System.Windows.Forms.PictureBox picTrattamenti;
        private System.Windows.Forms.Label lblSyncClienti;
        private System.Windows.Forms.PictureBox picClienti;
        private System.Windows.Forms.PictureBox picExpandMenu;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.Label lblSyncEventi;
        private System.Windows.Forms.PictureBox picEventi;
        private System.Windows.Forms.Label lblLineDown;
        private System.Windows.Forms.Label lblLineUp;
        private System.Windows.Forms.Button btnSyncroRisorse;
        private System.Windows.Forms.Button btnSyncroCustomer;
        private System.Windows.Forms.Button btnSyncroTreatment;
        private System.Windows.Forms.Panel panelSettings;
        private System.Windows.Forms.PictureBox picSaveSettings;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtTimerEvents;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtTimerAnag;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Button btnMinimize;
        private System.Windows.Forms.Button btnSyncro;
        private System.Windows.Forms.PictureBox picLogFile;

        #region PublicVariables/Properties

        bool _dragging = false;
        Point _start_point = new Point(0, 0);
        FormWindowState mLastState;

        private TextBox txtLogText;
        #endregion
        private ToolTip _ToolTipButton = new ToolTip();

    }
}
