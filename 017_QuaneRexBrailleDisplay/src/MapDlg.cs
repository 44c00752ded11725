/*
 * Shows the four Bluetooth braille-display channels with their device names and lets the user move
 * the selected channel's device to BT1, BT2 or BT3, or unassign it. Show rebuilds the list from
 * ProntoLib.BrailleDisplayMode each time, preselects the given channel and then displays the form
 * without blocking. Selecting an item enables only the actions that apply to it. The move and
 * unassign handlers call BrailleDisplayMode and then hide the form instead of closing it, so the
 * same instance can be shown again.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

using Pronto;

using PButton = Pronto.Controls.Button;
using PListBox = Pronto.Controls.ListBox;

namespace QuaneRexBrailleDisplay {
    public class MapDlg : System.Windows.Forms.Form {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lbChannels;
        private PListBox lsChannels;
        private PButton btClose;
        private PButton btMoveToBT1;
        private PButton btUnassign;
        private PButton btMoveToBT2;
        private PButton btMoveToBT3;
        /// <summary>
        /// Localizes control texts and registers btClose as both the default and the cancel button.
        /// </summary>
        private FormReader fr;

        public MapDlg() {

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            fr = new FormReader(this, false);
            // Runs after InitializeComponent, because the controls must already exist before their
            // texts can be localized.
            fr.LocalizeControls("BrailleDisplayPronto.xml", "ChannelDialog");
            fr.SetDefaultButton(btClose);
            fr.SetCancelButton(btClose);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing) {
                if (components != null) {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.lbChannels = new System.Windows.Forms.Label();
            this.lsChannels = new PListBox();
            this.btClose = new PButton();
            this.btMoveToBT1 = new PButton();
            this.btUnassign = new PButton();
            this.btMoveToBT2 = new PButton();
            this.btMoveToBT3 = new PButton();
            this.SuspendLayout();
            // 
            // lbChannels
            // 
            this.lbChannels.Location = new System.Drawing.Point(3, 11);
            this.lbChannels.Name = "lbChannels";
            this.lbChannels.Size = new System.Drawing.Size(389, 20);
            this.lbChannels.Text = "BT channels:";
            // 
            // lsChannels
            // 
            this.lsChannels.Location = new System.Drawing.Point(3, 34);
            this.lsChannels.Name = "lsChannels";
            this.lsChannels.Size = new System.Drawing.Size(389, 130);
            this.lsChannels.TabIndex = 0;
            this.lsChannels.SelectedIndexChanged += new System.EventHandler(this.lsChannels_SelectedIndexChanged);
            // 
            // btClose
            // 
            this.btClose.Location = new System.Drawing.Point(341, 170);
            this.btClose.Name = "btClose";
            this.btClose.Size = new System.Drawing.Size(51, 20);
            this.btClose.TabIndex = 5;
            this.btClose.Text = "Close";
            this.btClose.Click += new System.EventHandler(this.btClose_Click);
            // 
            // btMoveToBT1
            // 
            this.btMoveToBT1.Location = new System.Drawing.Point(3, 170);
            this.btMoveToBT1.Name = "btMoveToBT1";
            this.btMoveToBT1.Size = new System.Drawing.Size(83, 20);
            this.btMoveToBT1.TabIndex = 1;
            this.btMoveToBT1.Text = "Move to BT1";
            this.btMoveToBT1.Click += new System.EventHandler(this.MoveToBTChannel_Click);
            // 
            // btUnassign
            // 
            this.btUnassign.Location = new System.Drawing.Point(274, 170);
            this.btUnassign.Name = "btUnassign";
            this.btUnassign.Size = new System.Drawing.Size(61, 20);
            this.btUnassign.TabIndex = 4;
            this.btUnassign.Text = "Unassign";
            this.btUnassign.Click += new System.EventHandler(this.btUnassign_Click);
            // 
            // btMoveToBT2
            // 
            this.btMoveToBT2.Location = new System.Drawing.Point(92, 170);
            this.btMoveToBT2.Name = "btMoveToBT2";
            this.btMoveToBT2.Size = new System.Drawing.Size(85, 20);
            this.btMoveToBT2.TabIndex = 2;
            this.btMoveToBT2.Text = "Move to BT2";
            this.btMoveToBT2.Click += new System.EventHandler(this.MoveToBTChannel_Click);
            // 
            // btMoveToBT3
            // 
            this.btMoveToBT3.Location = new System.Drawing.Point(183, 170);
            this.btMoveToBT3.Name = "btMoveToBT3";
            this.btMoveToBT3.Size = new System.Drawing.Size(85, 20);
            this.btMoveToBT3.TabIndex = 3;
            this.btMoveToBT3.Text = "Move to BT3";
            this.btMoveToBT3.Click += new System.EventHandler(this.MoveToBTChannel_Click);
            // 
            // MapDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(395, 198);
            this.ControlBox = false;
            this.Controls.Add(this.btMoveToBT3);
            this.Controls.Add(this.btMoveToBT2);
            this.Controls.Add(this.btUnassign);
            this.Controls.Add(this.btClose);
            this.Controls.Add(this.btMoveToBT1);
            this.Controls.Add(this.lsChannels);
            this.Controls.Add(this.lbChannels);
            this.Name = "MapDlg";
            this.Text = "BTMapDlg";
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Rebuilt on every Show because each LocBDMChan reads its device name once, in its
        /// constructor. Without the rebuild, names would be stale after a swap or unassign.
        /// </summary>
        private void LoadChannelList() 
        {
            lsChannels.Items.Clear();
            lsChannels.Items.Add(new LocBDMChan(ProntoLib.BrailleDisplayMode.Channels.Bluetooth1));
            lsChannels.Items.Add(new LocBDMChan(ProntoLib.BrailleDisplayMode.Channels.Bluetooth2));
            lsChannels.Items.Add(new LocBDMChan(ProntoLib.BrailleDisplayMode.Channels.Bluetooth3));
            lsChannels.Items.Add(new LocBDMChan(ProntoLib.BrailleDisplayMode.Channels.Bluetooth4));
        }



        /// <summary>
        /// Hides Form.Show with new, so a call made through a Form-typed reference runs the base
        /// Show and skips the list rebuild and preselection.
        /// </summary>
        public new void Show(ProntoLib.BrailleDisplayMode.Channels channel) {
            LoadChannelList();
            try {
                // If no item matches, for example Channels.None, the loop selects nothing.
                for (int i = 0; i < lsChannels.Items.Count; i++) {
                    if (channel == ((LocBDMChan)lsChannels.Items[i]).Channel) {
                        lsChannels.SelectedIndex = i;
                        break;
                    }
                }
                lsChannels.Focus();
            } catch (Exception ex) {
                // The error is reported, but the form is still shown below.
                Pronto.StandardDialogs.MsgBox.Show(string.Format("{0} err: {1}", BrlApp.appStrings.internalError, ex), Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, null);
            }
            base.Show();
        }

        private void btClose_Click(object sender, EventArgs e) {
            Hide();
        }


        /// <summary>
        /// Shared by the three move buttons. The sender identifies the target channel. There is no
        /// BT4 button, so a sender other than these three leaves setChan as None.
        /// </summary>
        private void MoveToBTChannel_Click(object sender, System.EventArgs e) {
            LocBDMChan chan = lsChannels.SelectedItem as LocBDMChan;
            if (chan == null) {
                Pronto.StandardDialogs.MsgBox.Show(BrlApp.appStrings.noChannelSelected, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, null);
                return;
            }
            PButton b = (PButton)sender;
            ProntoLib.BrailleDisplayMode.Channels setChan = ProntoLib.BrailleDisplayMode.Channels.None;
            if (b == btMoveToBT1) setChan = ProntoLib.BrailleDisplayMode.Channels.Bluetooth1;
            else if (b == btMoveToBT2) setChan = ProntoLib.BrailleDisplayMode.Channels.Bluetooth2;
            else if (b == btMoveToBT3) setChan = ProntoLib.BrailleDisplayMode.Channels.Bluetooth3;
            // For example, with Bluetooth2 selected and "Move to BT1" clicked, this calls
            // SwapChannels(Bluetooth2, Bluetooth1).
            if (chan.Channel != setChan) {
                ProntoLib.BrailleDisplayMode.SwapChannels(chan.Channel, setChan);            
            }
            // Hides rather than closes so the dialog can be shown again later.
            Hide();
        }

        private void btUnassign_Click(object sender, System.EventArgs e) {
            LocBDMChan chan = lsChannels.SelectedItem as LocBDMChan;
            if (chan == null) {
                Pronto.StandardDialogs.MsgBox.Show(BrlApp.appStrings.noChannelSelected, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, null);
                return;
            }
            ProntoLib.BrailleDisplayMode.UnassignChannel(chan.Channel);
            Hide();
        }

        /// <summary>
        /// A null selection returns early and leaves the buttons as they were. For example,
        /// Bluetooth3 with a device enables Unassign, BT1 and BT2, and disables BT3. A channel
        /// without a device disables every action.
        /// </summary>
        private void lsChannels_SelectedIndexChanged(object sender, System.EventArgs e) {
            LocBDMChan chan = lsChannels.SelectedItem as LocBDMChan;
            if (chan == null) return;
            btUnassign.Enabled = chan.HasDevice;
            btMoveToBT1.Enabled = chan.HasDevice && (chan.Channel != ProntoLib.BrailleDisplayMode.Channels.Bluetooth1);
            btMoveToBT2.Enabled = chan.HasDevice && (chan.Channel != ProntoLib.BrailleDisplayMode.Channels.Bluetooth2);
            btMoveToBT3.Enabled = chan.HasDevice && (chan.Channel != ProntoLib.BrailleDisplayMode.Channels.Bluetooth3);
        }

        #region Internal Helper Class
        /// <summary>
        /// Holds the channel and its device name as they were when the item was built, and renders
        /// the list text.
        /// </summary>
        private class LocBDMChan {
            private String deviceName;

            public LocBDMChan(ProntoLib.BrailleDisplayMode.Channels channel) {
                deviceName = "";
                Channel = channel;
                deviceName = ProntoLib.BrailleDisplayMode.get_GetDeviceName(channel);
                HasDevice = true;
                // A null name means no device: HasDevice becomes false and the item shows empty
                // parentheses. An empty name means a device without a name, which is shown as the
                // localized unknown-device text.
                if (deviceName == null) {
                    deviceName = "";
                    HasDevice = false;
                }
                else if (deviceName.Length == 0) {
                    deviceName = BrlApp.appStrings.unknownDevice;
                }
            }

            public ProntoLib.BrailleDisplayMode.Channels Channel { get; private set; }
            public bool HasDevice { get; set; }

            public override string ToString() {
                string loc = "";
                switch (Channel) {
                case ProntoLib.BrailleDisplayMode.Channels.Bluetooth1: loc = BrlApp.appStrings.bt1; break;
                case ProntoLib.BrailleDisplayMode.Channels.Bluetooth2: loc = BrlApp.appStrings.bt2; break;
                case ProntoLib.BrailleDisplayMode.Channels.Bluetooth3: loc = BrlApp.appStrings.bt3; break;
                case ProntoLib.BrailleDisplayMode.Channels.Bluetooth4: loc = BrlApp.appStrings.bt4; break;
                }
                // Produces "label (device)". A channel outside the four cases gets an empty label.
                return String.Format("{0} ({1})", loc, deviceName);
            }
        }
        #endregion
    }
}
