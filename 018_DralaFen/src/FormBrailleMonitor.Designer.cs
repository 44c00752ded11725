namespace DralaFen
{
    partial class FormBrailleMonitor
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ListBoxPairedDevices = new Pronto.Controls.ListBox();
            this.LabelPairedDevices = new System.Windows.Forms.Label();
            this.ButtonDisconnect = new Pronto.Controls.Button();
            this.ButtonConnect = new Pronto.Controls.Button();
            this.ListBoxEvents = new Pronto.Controls.ListBox();
            this.LabelEvents = new System.Windows.Forms.Label();
            this.btnClose = new Pronto.Controls.Button();
            this.LabelDotsReceived = new System.Windows.Forms.Label();
            this.TextBoxDotsReceived = new Pronto.Controls.TextBox();
            this.ButtonRefresh = new Pronto.Controls.Button();
            this.CheckBoxSpeakEvents = new Pronto.Controls.CheckBox();
            this.SuspendLayout();
            // 
            // ListBoxPairedDevices
            // 
            this.ListBoxPairedDevices.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.ListBoxPairedDevices.Location = new System.Drawing.Point(25, 46);
            this.ListBoxPairedDevices.Name = "ListBoxPairedDevices";
            this.ListBoxPairedDevices.Size = new System.Drawing.Size(232, 32);
            this.ListBoxPairedDevices.TabIndex = 1;
            // 
            // LabelPairedDevices
            // 
            this.LabelPairedDevices.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.LabelPairedDevices.Location = new System.Drawing.Point(13, 32);
            this.LabelPairedDevices.Name = "LabelPairedDevices";
            this.LabelPairedDevices.Size = new System.Drawing.Size(135, 20);
            this.LabelPairedDevices.Text = "Paired devices";
            // 
            // ButtonDisconnect
            // 
            this.ButtonDisconnect.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.ButtonDisconnect.Location = new System.Drawing.Point(88, 108);
            this.ButtonDisconnect.Name = "ButtonDisconnect";
            this.ButtonDisconnect.Size = new System.Drawing.Size(106, 20);
            this.ButtonDisconnect.TabIndex = 3;
            this.ButtonDisconnect.Text = "Disconnect";
            this.ButtonDisconnect.Click += new System.EventHandler(this.ButtonDisconnect_Click);
            // 
            // ButtonConnect
            // 
            this.ButtonConnect.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.ButtonConnect.Location = new System.Drawing.Point(88, 86);
            this.ButtonConnect.Name = "ButtonConnect";
            this.ButtonConnect.Size = new System.Drawing.Size(106, 20);
            this.ButtonConnect.TabIndex = 2;
            this.ButtonConnect.Text = "Connect";
            this.ButtonConnect.Click += new System.EventHandler(this.ButtonConnect_Click);
            // 
            // ListBoxEvents
            // 
            this.ListBoxEvents.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.ListBoxEvents.Location = new System.Drawing.Point(25, 176);
            this.ListBoxEvents.Name = "ListBoxEvents";
            this.ListBoxEvents.Size = new System.Drawing.Size(232, 64);
            this.ListBoxEvents.TabIndex = 5;
            // 
            // LabelEvents
            // 
            this.LabelEvents.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.LabelEvents.Location = new System.Drawing.Point(12, 160);
            this.LabelEvents.Name = "LabelEvents";
            this.LabelEvents.Size = new System.Drawing.Size(135, 20);
            this.LabelEvents.Text = "Events";
            // 
            // btnClose
            // 
            this.btnClose.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.btnClose.Location = new System.Drawing.Point(88, 296);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(106, 20);
            this.btnClose.TabIndex = 7;
            this.btnClose.Text = "Close";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // LabelDotsReceived
            // 
            this.LabelDotsReceived.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.LabelDotsReceived.Location = new System.Drawing.Point(13, 252);
            this.LabelDotsReceived.Name = "LabelDotsReceived";
            this.LabelDotsReceived.Size = new System.Drawing.Size(135, 20);
            this.LabelDotsReceived.Text = "Dots received";
            // 
            // TextBoxDotsReceived
            // 
            this.TextBoxDotsReceived.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.TextBoxDotsReceived.Location = new System.Drawing.Point(25, 266);
            this.TextBoxDotsReceived.Name = "TextBoxDotsReceived";
            this.TextBoxDotsReceived.ReadOnly = true;
            this.TextBoxDotsReceived.Size = new System.Drawing.Size(232, 18);
            this.TextBoxDotsReceived.TabIndex = 6;
            // 
            // ButtonRefresh
            // 
            this.ButtonRefresh.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.ButtonRefresh.Location = new System.Drawing.Point(88, 10);
            this.ButtonRefresh.Name = "ButtonRefresh";
            this.ButtonRefresh.Size = new System.Drawing.Size(106, 20);
            this.ButtonRefresh.TabIndex = 0;
            this.ButtonRefresh.Text = "Refresh";
            this.ButtonRefresh.Click += new System.EventHandler(this.ButtonRefresh_Click);
            // 
            // CheckBoxSpeakEvents
            // 
            this.CheckBoxSpeakEvents.Location = new System.Drawing.Point(82, 138);
            this.CheckBoxSpeakEvents.Name = "CheckBoxSpeakEvents";
            this.CheckBoxSpeakEvents.Size = new System.Drawing.Size(116, 20);
            this.CheckBoxSpeakEvents.TabIndex = 4;
            this.CheckBoxSpeakEvents.Text = "Always speak events";
            this.CheckBoxSpeakEvents.CheckedChanged += new System.EventHandler(this.CheckBoxSpeakEvents_CheckStateChanged);
            // 
            // FormBrailleMonitor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(283, 329);
            this.Controls.Add(this.CheckBoxSpeakEvents);
            this.Controls.Add(this.ButtonRefresh);
            this.Controls.Add(this.TextBoxDotsReceived);
            this.Controls.Add(this.LabelDotsReceived);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.ListBoxEvents);
            this.Controls.Add(this.LabelEvents);
            this.Controls.Add(this.ButtonDisconnect);
            this.Controls.Add(this.ButtonConnect);
            this.Controls.Add(this.ListBoxPairedDevices);
            this.Controls.Add(this.LabelPairedDevices);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormBrailleMonitor";
            this.Text = "Braille monitor";
            this.Deactivate += new System.EventHandler(this.FormBrailleMonitor_Deactivate);
            this.Load += new System.EventHandler(this.FormBrailleMonitor_Load);
            this.Activated += new System.EventHandler(this.FormBrailleMonitor_Activated);
            this.ResumeLayout(false);
        }

        private Pronto.Controls.ListBox ListBoxPairedDevices;
        private System.Windows.Forms.Label LabelPairedDevices;
        private Pronto.Controls.Button ButtonDisconnect;
        private Pronto.Controls.Button ButtonConnect;
        private Pronto.Controls.ListBox ListBoxEvents;
        private System.Windows.Forms.Label LabelEvents;
        private Pronto.Controls.Button btnClose;
        private System.Windows.Forms.Label LabelDotsReceived;
        private Pronto.Controls.TextBox TextBoxDotsReceived;
        private Pronto.Controls.Button ButtonRefresh;
        private Pronto.Controls.CheckBox CheckBoxSpeakEvents;
    }
}
