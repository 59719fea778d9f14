namespace Talratra.AutomationServer.Service
{
    partial class frmInfo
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmInfo));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.btnSave = new System.Windows.Forms.Button();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.lblApplicationName = new System.Windows.Forms.Label();
            this.lblCopyright = new System.Windows.Forms.Label();
            this.lblVersion = new System.Windows.Forms.Label();
            this.lblLicenseData = new System.Windows.Forms.Label();
            this.lblLicenseState = new System.Windows.Forms.Label();
            this.lblHostName = new System.Windows.Forms.Label();
            this.lblMAC = new System.Windows.Forms.Label();
            this.lblLicenseMode = new System.Windows.Forms.Label();
            this.lblLicenseFile = new System.Windows.Forms.Label();
            this.lblServerName = new System.Windows.Forms.Label();
            this.lblPort = new System.Windows.Forms.Label();
            this.txtLicenseState = new System.Windows.Forms.TextBox();
            this.txtHostName = new System.Windows.Forms.TextBox();
            this.txtMAC = new System.Windows.Forms.TextBox();
            this.txtLicenseFile = new System.Windows.Forms.TextBox();
            this.txtServerName = new System.Windows.Forms.TextBox();
            this.txtPort = new System.Windows.Forms.TextBox();
            this.rdbLocal = new System.Windows.Forms.RadioButton();
            this.rdbNetwork = new System.Windows.Forms.RadioButton();
            this.btnSelectLicenseFile = new System.Windows.Forms.Button();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.btnSave, 3, 11);
            this.tableLayoutPanel1.Controls.Add(this.pictureBox1, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.lblApplicationName, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.lblCopyright, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.lblVersion, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.lblLicenseData, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.lblLicenseState, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.lblHostName, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.lblMAC, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.lblLicenseMode, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.lblLicenseFile, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.lblServerName, 1, 8);
            this.tableLayoutPanel1.Controls.Add(this.lblPort, 1, 9);
            this.tableLayoutPanel1.Controls.Add(this.txtLicenseState, 2, 3);
            this.tableLayoutPanel1.Controls.Add(this.txtHostName, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.txtMAC, 2, 5);
            this.tableLayoutPanel1.Controls.Add(this.txtLicenseFile, 2, 7);
            this.tableLayoutPanel1.Controls.Add(this.txtServerName, 2, 8);
            this.tableLayoutPanel1.Controls.Add(this.txtPort, 2, 9);
            this.tableLayoutPanel1.Controls.Add(this.rdbLocal, 2, 6);
            this.tableLayoutPanel1.Controls.Add(this.rdbNetwork, 3, 6);
            this.tableLayoutPanel1.Controls.Add(this.btnSelectLicenseFile, 4, 7);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // btnSave
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.btnSave, 2);
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.FlatAppearance.BorderSize = 0;
            this.btnSave.Name = "btnSave";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // pictureBox1
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.pictureBox1, 5);
            resources.ApplyResources(this.pictureBox1, "pictureBox1");
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.TabStop = false;
            // 
            // lblApplicationName
            // 
            resources.ApplyResources(this.lblApplicationName, "lblApplicationName");
            this.lblApplicationName.Name = "lblApplicationName";
            // 
            // lblCopyright
            // 
            resources.ApplyResources(this.lblCopyright, "lblCopyright");
            this.lblCopyright.Name = "lblCopyright";
            // 
            // lblVersion
            // 
            resources.ApplyResources(this.lblVersion, "lblVersion");
            this.lblVersion.Name = "lblVersion";
            // 
            // lblLicenseData
            // 
            resources.ApplyResources(this.lblLicenseData, "lblLicenseData");
            this.lblLicenseData.Name = "lblLicenseData";
            // 
            // lblLicenseState
            // 
            resources.ApplyResources(this.lblLicenseState, "lblLicenseState");
            this.lblLicenseState.Name = "lblLicenseState";
            // 
            // lblHostName
            // 
            resources.ApplyResources(this.lblHostName, "lblHostName");
            this.lblHostName.Name = "lblHostName";
            // 
            // lblMAC
            // 
            resources.ApplyResources(this.lblMAC, "lblMAC");
            this.lblMAC.Name = "lblMAC";
            // 
            // lblLicenseMode
            // 
            resources.ApplyResources(this.lblLicenseMode, "lblLicenseMode");
            this.lblLicenseMode.Name = "lblLicenseMode";
            // 
            // lblLicenseFile
            // 
            resources.ApplyResources(this.lblLicenseFile, "lblLicenseFile");
            this.lblLicenseFile.Name = "lblLicenseFile";
            // 
            // lblServerName
            // 
            resources.ApplyResources(this.lblServerName, "lblServerName");
            this.lblServerName.Name = "lblServerName";
            // 
            // lblPort
            // 
            resources.ApplyResources(this.lblPort, "lblPort");
            this.lblPort.Name = "lblPort";
            // 
            // txtLicenseState
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.txtLicenseState, 2);
            resources.ApplyResources(this.txtLicenseState, "txtLicenseState");
            this.txtLicenseState.Name = "txtLicenseState";
            this.txtLicenseState.ReadOnly = true;
            // 
            // txtHostName
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.txtHostName, 2);
            resources.ApplyResources(this.txtHostName, "txtHostName");
            this.txtHostName.Name = "txtHostName";
            this.txtHostName.ReadOnly = true;
            // 
            // txtMAC
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.txtMAC, 2);
            resources.ApplyResources(this.txtMAC, "txtMAC");
            this.txtMAC.Name = "txtMAC";
            this.txtMAC.ReadOnly = true;
            // 
            // txtLicenseFile
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.txtLicenseFile, 2);
            resources.ApplyResources(this.txtLicenseFile, "txtLicenseFile");
            this.txtLicenseFile.Name = "txtLicenseFile";
            this.txtLicenseFile.ReadOnly = true;
            // 
            // txtServerName
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.txtServerName, 2);
            resources.ApplyResources(this.txtServerName, "txtServerName");
            this.txtServerName.Name = "txtServerName";
            this.txtServerName.ReadOnly = true;
            // 
            // txtPort
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.txtPort, 2);
            resources.ApplyResources(this.txtPort, "txtPort");
            this.txtPort.Name = "txtPort";
            this.txtPort.ReadOnly = true;
            this.txtPort.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtPort_KeyPress);
            // 
            // rdbLocal
            // 
            resources.ApplyResources(this.rdbLocal, "rdbLocal");
            this.rdbLocal.Name = "rdbLocal";
            this.rdbLocal.TabStop = true;
            this.rdbLocal.UseVisualStyleBackColor = true;
            this.rdbLocal.CheckedChanged += new System.EventHandler(this.rdbLocal_CheckedChanged);
            // 
            // rdbNetwork
            // 
            resources.ApplyResources(this.rdbNetwork, "rdbNetwork");
            this.rdbNetwork.Name = "rdbNetwork";
            this.rdbNetwork.TabStop = true;
            this.rdbNetwork.UseVisualStyleBackColor = true;
            // 
            // btnSelectLicenseFile
            // 
            resources.ApplyResources(this.btnSelectLicenseFile, "btnSelectLicenseFile");
            this.btnSelectLicenseFile.Name = "btnSelectLicenseFile";
            this.btnSelectLicenseFile.UseVisualStyleBackColor = true;
            this.btnSelectLicenseFile.Click += new System.EventHandler(this.btnSelectLicenseFile_Click);
            // 
            // frmInfo
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmInfo";
            this.ShowInTaskbar = false;
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.Label lblApplicationName;
        private System.Windows.Forms.Label lblCopyright;
        private System.Windows.Forms.Label lblVersion;
        private System.Windows.Forms.Label lblLicenseData;
        private System.Windows.Forms.Label lblLicenseState;
        private System.Windows.Forms.Label lblHostName;
        private System.Windows.Forms.Label lblMAC;
        private System.Windows.Forms.Label lblLicenseMode;
        private System.Windows.Forms.Label lblLicenseFile;
        private System.Windows.Forms.Label lblServerName;
        private System.Windows.Forms.Label lblPort;
        private System.Windows.Forms.TextBox txtLicenseState;
        private System.Windows.Forms.TextBox txtHostName;
        private System.Windows.Forms.TextBox txtMAC;
        private System.Windows.Forms.TextBox txtLicenseFile;
        private System.Windows.Forms.TextBox txtServerName;
        private System.Windows.Forms.TextBox txtPort;
        private System.Windows.Forms.RadioButton rdbLocal;
        private System.Windows.Forms.RadioButton rdbNetwork;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Button btnSelectLicenseFile;
    }
}
