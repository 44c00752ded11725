namespace QuaneRexBluetooth
{
    partial class BluetoothForm
    {
        /// <summary>
         /// Clean up any resources being used.
        /// </summary>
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
            this.btRefresh = new Pronto.Controls.Button();
            this.chkBTOnOff = new Pronto.Controls.CheckBox();
            this.lsDevices = new Pronto.Controls.ListBox();
            this.lbDevices = new System.Windows.Forms.Label();
            this.btShowBTInfo = new Pronto.Controls.Button();
            this.btPair = new Pronto.Controls.Button();
            this.btUnpair = new Pronto.Controls.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // btRefresh
            // 
            this.btRefresh.Location = new System.Drawing.Point(12, 30);
            this.btRefresh.Name = "btRefresh";
            this.btRefresh.Size = new System.Drawing.Size(60, 20);
            this.btRefresh.TabIndex = 2;
            this.btRefresh.Text = "Scan";
            this.btRefresh.Click += new System.EventHandler(this.btRefresh_Click);
            // 
            // chkBTOnOff
            // 
            this.chkBTOnOff.Location = new System.Drawing.Point(12, 4);
            this.chkBTOnOff.Name = "chkBTOnOff";
            this.chkBTOnOff.Size = new System.Drawing.Size(147, 20);
            this.chkBTOnOff.TabIndex = 0;
            this.chkBTOnOff.Text = "Bluetooth On Off";
            // 
            // lsDevices
            // 
            this.lsDevices.Location = new System.Drawing.Point(12, 78);
            this.lsDevices.Name = "lsDevices";
            this.lsDevices.Size = new System.Drawing.Size(326, 210);
            this.lsDevices.TabIndex = 1;
            this.lsDevices.GotFocus += new System.EventHandler(this.lsDevices_GotFocus);
            this.lsDevices.SelectedIndexChanged += new System.EventHandler(this.lsDevices_SelectedIndexChanged);
            // 
            // lbDevices
            // 
            this.lbDevices.Location = new System.Drawing.Point(12, 55);
            this.lbDevices.Name = "lbDevices";
            this.lbDevices.Size = new System.Drawing.Size(100, 20);
            this.lbDevices.Text = "Devices";
            // 
            // btShowBTInfo
            // 
            this.btShowBTInfo.Location = new System.Drawing.Point(164, 294);
            this.btShowBTInfo.Name = "btShowBTInfo";
            this.btShowBTInfo.Size = new System.Drawing.Size(174, 20);
            this.btShowBTInfo.TabIndex = 6;
            this.btShowBTInfo.Text = "Show Bluetooth Info";
            this.btShowBTInfo.Click += new System.EventHandler(this.btProperties_Click);
            // 
            // btPair
            // 
            this.btPair.Location = new System.Drawing.Point(12, 294);
            this.btPair.Name = "btPair";
            this.btPair.Size = new System.Drawing.Size(58, 20);
            this.btPair.TabIndex = 4;
            this.btPair.Text = "Pair";
            this.btPair.Click += new System.EventHandler(this.btPair_Click);
            // 
            // btUnpair
            // 
            this.btUnpair.Location = new System.Drawing.Point(76, 294);
            this.btUnpair.Name = "btUnpair";
            this.btUnpair.Size = new System.Drawing.Size(81, 20);
            this.btUnpair.TabIndex = 5;
            this.btUnpair.Text = "Unpair";
            this.btUnpair.Click += new System.EventHandler(this.btUnpair_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(127, 321);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(72, 20);
            this.btnOK.TabIndex = 7;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // BluetoothForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(368, 345);
            this.ControlBox = false;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btUnpair);
            this.Controls.Add(this.btPair);
            this.Controls.Add(this.btShowBTInfo);
            this.Controls.Add(this.lbDevices);
            this.Controls.Add(this.lsDevices);
            this.Controls.Add(this.chkBTOnOff);
            this.Controls.Add(this.btRefresh);
            this.Name = "BluetoothForm";
            this.Text = "BluetoothForm";
            this.ResumeLayout(false);
        }
        #endregion

        private System.ComponentModel.IContainer components = null;
        private Pronto.Controls.Button btRefresh;
        private Pronto.Controls.CheckBox chkBTOnOff;
        private Pronto.Controls.ListBox lsDevices;
        private System.Windows.Forms.Label lbDevices;
        private Pronto.Controls.Button btShowBTInfo;
        private Pronto.Controls.Button btPair;
        private Pronto.Controls.Button btUnpair;
        private System.Windows.Forms.Button btnOK;
    }
}
