namespace QuaneRexWireless
{
    partial class ProntoWirelessForm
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
            this.chkToggleWireless = new Pronto.Controls.CheckBox();
            this.lstAPs = new Pronto.Controls.ListBox();
            this.btnScan = new Pronto.Controls.Button();
            this.btnConnect = new Pronto.Controls.Button();
            this.btnForget = new Pronto.Controls.Button();
            this.btnInfo = new Pronto.Controls.Button();
            this.tmrScan = new System.Windows.Forms.Timer();
            this.lblNetList = new System.Windows.Forms.Label();
            this.btnManual = new System.Windows.Forms.Button();
            this.tmrReScan = new System.Windows.Forms.Timer();
            this.btnOK = new Pronto.Controls.Button();
            this.tmr_AuthError = new System.Windows.Forms.Timer();
            this.tmr_AutoConnect = new System.Windows.Forms.Timer();
            this.SuspendLayout();
            // 
            // chkToggleWireless
            // 
            this.chkToggleWireless.Location = new System.Drawing.Point(2, 4);
            this.chkToggleWireless.Name = "chkToggleWireless";
            this.chkToggleWireless.Size = new System.Drawing.Size(108, 20);
            this.chkToggleWireless.TabIndex = 0;
            this.chkToggleWireless.Text = "Use Wireless";
            this.chkToggleWireless.CheckedChanged += new System.EventHandler(this.chkToggleWireless_CheckStateChanged);
            // 
            // lstAPs
            // 
            this.lstAPs.Location = new System.Drawing.Point(4, 47);
            this.lstAPs.Name = "lstAPs";
            this.lstAPs.Size = new System.Drawing.Size(320, 114);
            this.lstAPs.TabIndex = 1;
            this.lstAPs.SelectedIndexChanged += new System.EventHandler(this.lstAPs_SelectedIndexChanged);
            // 
            // btnScan
            // 
            this.btnScan.Location = new System.Drawing.Point(5, 168);
            this.btnScan.Name = "btnScan";
            this.btnScan.Size = new System.Drawing.Size(60, 20);
            this.btnScan.TabIndex = 2;
            this.btnScan.Text = "Scan";
            this.btnScan.Click += new System.EventHandler(this.btnScan_Click);
            // 
            // btnConnect
            // 
            this.btnConnect.Location = new System.Drawing.Point(67, 168);
            this.btnConnect.Name = "btnConnect";
            this.btnConnect.Size = new System.Drawing.Size(57, 20);
            this.btnConnect.TabIndex = 3;
            this.btnConnect.Text = "Connect";
            this.btnConnect.Click += new System.EventHandler(this.btnConnect_Click);
            // 
            // btnForget
            // 
            this.btnForget.Location = new System.Drawing.Point(126, 168);
            this.btnForget.Name = "btnForget";
            this.btnForget.Size = new System.Drawing.Size(57, 20);
            this.btnForget.TabIndex = 4;
            this.btnForget.Text = "Forget";
            this.btnForget.Click += new System.EventHandler(this.btnForget_Click);
            // 
            // btnInfo
            // 
            this.btnInfo.Location = new System.Drawing.Point(264, 168);
            this.btnInfo.Name = "btnInfo";
            this.btnInfo.Size = new System.Drawing.Size(59, 20);
            this.btnInfo.TabIndex = 5;
            this.btnInfo.Text = "Info";
            this.btnInfo.Click += new System.EventHandler(this.btnInfo_Click);
            // 
            // tmrScan
            // 
            this.tmrScan.Interval = 30000;
            this.tmrScan.Tick += new System.EventHandler(this.tmrScan_Tick);
            // 
            // lblNetList
            // 
            this.lblNetList.Location = new System.Drawing.Point(2, 25);
            this.lblNetList.Name = "lblNetList";
            this.lblNetList.Size = new System.Drawing.Size(130, 20);
            this.lblNetList.Text = "Available Networks:";
            // 
            // btnManual
            // 
            this.btnManual.Location = new System.Drawing.Point(189, 168);
            this.btnManual.Name = "btnManual";
            this.btnManual.Size = new System.Drawing.Size(72, 20);
            this.btnManual.TabIndex = 6;
            this.btnManual.Text = "Manual Connect";
            this.btnManual.Click += new System.EventHandler(this.btnManual_Click);
            // 
            // tmrReScan
            // 
            this.tmrReScan.Interval = 2000;
            this.tmrReScan.Tick += new System.EventHandler(this.tmrReScan_Tick);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(130, 194);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(59, 20);
            this.btnOK.TabIndex = 8;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // tmr_AuthError
            // 
            this.tmr_AuthError.Interval = 5000;
            this.tmr_AuthError.Tick += new System.EventHandler(this.tmr_AuthError_Tick);
            // 
            // tmr_AutoConnect
            // 
            this.tmr_AutoConnect.Interval = 1000;
            this.tmr_AutoConnect.Tick += new System.EventHandler(this.tmr_AutoConnect_Tick);
            // 
            // ProntoWirelessForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(327, 217);
            this.ControlBox = false;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnManual);
            this.Controls.Add(this.lblNetList);
            this.Controls.Add(this.btnInfo);
            this.Controls.Add(this.btnForget);
            this.Controls.Add(this.btnConnect);
            this.Controls.Add(this.btnScan);
            this.Controls.Add(this.lstAPs);
            this.Controls.Add(this.chkToggleWireless);
            this.Name = "ProntoWirelessForm";
            this.Text = "ProntoWirelessForm";
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Timer tmrScan;
        private System.Windows.Forms.Label lblNetList;
        private Pronto.Controls.CheckBox chkToggleWireless;
        private Pronto.Controls.ListBox lstAPs;
        private Pronto.Controls.Button btnScan;
        private Pronto.Controls.Button btnConnect;
        private Pronto.Controls.Button btnForget;
        private Pronto.Controls.Button btnInfo;
        private System.Windows.Forms.Button btnManual;
        private System.Windows.Forms.Timer tmrReScan;
        private Pronto.Controls.Button btnOK;
        private System.Windows.Forms.Timer tmr_AuthError;
        private System.Windows.Forms.Timer tmr_AutoConnect;
    }
}
