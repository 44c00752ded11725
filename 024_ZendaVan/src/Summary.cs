/*
 * Shows page statistics from an XML string in a dialog of read-only fields. The constructor builds
 * the controls, localizes them through a FormReader, makes the OK button both the default and the
 * cancel button, then parses the XML. ParseXml fills one field per known child element. It hands
 * the access_keys element to ParseAccessKeys, which lists "key, text" entries. The access-key
 * label and list appear only when at least one entry is listed. Clicking OK disposes the form.
 */
using System;
using System.Windows.Forms;
using System.Xml;

namespace ZendaVan {

    public class Summary : Form {
        private System.ComponentModel.IContainer components;
        private Label label1;
        private Pronto.Controls.TextBox TitleTextBox;
        private Label label2;
        private Pronto.Controls.TextBox URLTextBox;
        private Label label3;
        private Pronto.Controls.TextBox FramesTextBox;
        private Pronto.Controls.TextBox LinksTextBox;
        private Label label4;
        private Pronto.Controls.TextBox CharactersTextBox;
        private Label label5;
        private Pronto.Controls.TextBox ImagesTextBox;
        private Label label6;
        private Label label7;
        private Pronto.Controls.TextBox ControlsTextBox;
        private Button OKButton;
        private Label AccessKeysLabel;
        private Pronto.Controls.ListBox AccessKeysListBox;
        private Pronto.Controls.TextBox TablesTextBox;
        private Label label8;
        private Pronto.Controls.TextBox FeedsTextBox;
        private Label label9;
        private Pronto.FormReader FormReader;

        /// <summary>
        /// Controls are created first and the XML is parsed last, so parsing writes into controls
        /// that already exist and are localized.
        /// </summary>
        public Summary(string summaryXml) {
            InitializeComponent();
            FormReader = new Pronto.FormReader(this, false);
            FormReader.LocalizeControls("WebBrowser.xml", null);
            FormReader.SetDefaultButton(OKButton);
            FormReader.SetCancelButton(OKButton);
            ParseXml(summaryXml);
        }

        /// <summary>
        /// Releases the component container only on an explicit dispose, then lets the base Form
        /// release its controls.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Labels sit at x 3 or 185 and values at x 97 or 279. Rows step 29 pixels from y 7 (7, 36,
        /// 65, 94, 123, 152), with OK below at y 192.
        /// </summary>
        private void InitializeComponent() {
            this.label1 = new Label();
            this.TitleTextBox = new Pronto.Controls.TextBox();
            this.label2 = new Label();
            this.URLTextBox = new Pronto.Controls.TextBox();
            this.label3 = new Label();
            this.FramesTextBox = new Pronto.Controls.TextBox();
            this.LinksTextBox = new Pronto.Controls.TextBox();
            this.label4 = new Label();
            this.CharactersTextBox = new Pronto.Controls.TextBox();
            this.label5 = new Label();
            this.ImagesTextBox = new Pronto.Controls.TextBox();
            this.label6 = new Label();
            this.label7 = new Label();
            this.ControlsTextBox = new Pronto.Controls.TextBox();
            this.OKButton = new Button();
            this.AccessKeysLabel = new Label();
            this.AccessKeysListBox = new Pronto.Controls.ListBox();
            this.TablesTextBox = new Pronto.Controls.TextBox();
            this.label8 = new Label();
            this.FeedsTextBox = new Pronto.Controls.TextBox();
            this.label9 = new Label();
            this.SuspendLayout();
            //
            // label1
            //
            this.label1.Location = new System.Drawing.Point(3, 7);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(90, 20);
            this.label1.Text = "Title:";
            //
            // TitleTextBox
            //
            this.TitleTextBox.Location = new System.Drawing.Point(97, 7);
            this.TitleTextBox.Name = "TitleTextBox";
            this.TitleTextBox.ReadOnly = true;
            this.TitleTextBox.Size = new System.Drawing.Size(218, 23);
            this.TitleTextBox.TabIndex = 0;
            this.TitleTextBox.UseReadingVoiceForContent = true;
            //
            // label2
            //
            this.label2.Location = new System.Drawing.Point(3, 36);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(90, 20);
            this.label2.Text = "URL:";
            //
            // URLTextBox
            //
            this.URLTextBox.Location = new System.Drawing.Point(97, 36);
            this.URLTextBox.Name = "URLTextBox";
            this.URLTextBox.NonLiteraryContext = true;
            this.URLTextBox.ReadOnly = true;
            this.URLTextBox.Size = new System.Drawing.Size(218, 23);
            this.URLTextBox.TabIndex = 1;
            this.URLTextBox.ParserControlData = Pronto.ParserControl.AllSymbols;
            //
            // label3
            //
            this.label3.Location = new System.Drawing.Point(3, 65);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(90, 20);
            this.label3.Text = "Frames:";
            //
            // FramesTextBox
            //
            this.FramesTextBox.Location = new System.Drawing.Point(97, 65);
            this.FramesTextBox.Name = "FramesTextBox";
            this.FramesTextBox.ReadOnly = true;
            this.FramesTextBox.Size = new System.Drawing.Size(36, 23);
            this.FramesTextBox.TabIndex = 2;
            //
            // LinksTextBox
            //
            this.LinksTextBox.Location = new System.Drawing.Point(279, 65);
            this.LinksTextBox.Name = "LinksTextBox";
            this.LinksTextBox.ReadOnly = true;
            this.LinksTextBox.Size = new System.Drawing.Size(36, 23);
            this.LinksTextBox.TabIndex = 3;
            //
            // label4
            //
            this.label4.Location = new System.Drawing.Point(185, 65);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(88, 20);
            this.label4.Text = "Links:";
            //
            // CharactersTextBox
            //
            this.CharactersTextBox.Location = new System.Drawing.Point(97, 94);
            this.CharactersTextBox.Name = "CharactersTextBox";
            this.CharactersTextBox.ReadOnly = true;
            this.CharactersTextBox.Size = new System.Drawing.Size(36, 23);
            this.CharactersTextBox.TabIndex = 4;
            //
            // label5
            //
            this.label5.Location = new System.Drawing.Point(3, 94);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(90, 20);
            this.label5.Text = "Characters:";
            //
            // ImagesTextBox
            //
            this.ImagesTextBox.Location = new System.Drawing.Point(279, 94);
            this.ImagesTextBox.Name = "ImagesTextBox";
            this.ImagesTextBox.ReadOnly = true;
            this.ImagesTextBox.Size = new System.Drawing.Size(36, 23);
            this.ImagesTextBox.TabIndex = 5;
            //
            // label6
            //
            this.label6.Location = new System.Drawing.Point(185, 94);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(88, 20);
            this.label6.Text = "Images:";
            //
            // label7
            //
            this.label7.Location = new System.Drawing.Point(3, 123);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(90, 20);
            this.label7.Text = "Controls:";
            //
            // ControlsTextBox
            //
            this.ControlsTextBox.Location = new System.Drawing.Point(97, 123);
            this.ControlsTextBox.Name = "ControlsTextBox";
            this.ControlsTextBox.ReadOnly = true;
            this.ControlsTextBox.Size = new System.Drawing.Size(36, 23);
            this.ControlsTextBox.TabIndex = 6;
            //
            // OKButton
            //
            this.OKButton.Location = new System.Drawing.Point(131, 192);
            this.OKButton.Name = "OKButton";
            this.OKButton.Size = new System.Drawing.Size(72, 20);
            this.OKButton.TabIndex = 8;
            this.OKButton.Text = "Ok";
            this.OKButton.Click += new EventHandler(this.OKButton_Click);
            //
            // AccessKeysLabel
            //
            this.AccessKeysLabel.Location = new System.Drawing.Point(185, 152);
            this.AccessKeysLabel.Name = "AccessKeysLabel";
            this.AccessKeysLabel.Size = new System.Drawing.Size(90, 20);
            this.AccessKeysLabel.Text = "Access Keys:";
            //
            // AccessKeysListBox
            //
            this.AccessKeysListBox.Location = new System.Drawing.Point(279, 152);
            this.AccessKeysListBox.Name = "AccessKeysListBox";
            this.AccessKeysListBox.Size = new System.Drawing.Size(36, 34);
            this.AccessKeysListBox.TabIndex = 7;
            this.AccessKeysListBox.UseReadingVoiceForContent = true;
            //
            // TablesTextBox
            //
            this.TablesTextBox.Location = new System.Drawing.Point(279, 123);
            this.TablesTextBox.Name = "TablesTextBox";
            this.TablesTextBox.ReadOnly = true;
            this.TablesTextBox.Size = new System.Drawing.Size(36, 23);
            this.TablesTextBox.TabIndex = 17;
            //
            // label8
            //
            this.label8.Location = new System.Drawing.Point(185, 123);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(88, 20);
            this.label8.Text = "Tables:";
            //
            // FeedsTextBox
            //
            this.FeedsTextBox.Location = new System.Drawing.Point(97, 152);
            this.FeedsTextBox.Name = "FeedsTextBox";
            this.FeedsTextBox.ReadOnly = true;
            this.FeedsTextBox.Size = new System.Drawing.Size(36, 23);
            this.FeedsTextBox.TabIndex = 28;
            //
            // label9
            //
            this.label9.Location = new System.Drawing.Point(3, 152);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(88, 20);
            this.label9.Text = "Web Feeds:";
            //
            // Summary
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(318, 215);
            this.Controls.Add(this.FeedsTextBox);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.TablesTextBox);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.AccessKeysListBox);
            this.Controls.Add(this.AccessKeysLabel);
            this.Controls.Add(this.OKButton);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.ControlsTextBox);
            this.Controls.Add(this.ImagesTextBox);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.CharactersTextBox);
            this.Controls.Add(this.LinksTextBox);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.FramesTextBox);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.URLTextBox);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.TitleTextBox);
            this.Controls.Add(this.label1);
            this.Name = "Summary";
            this.Text = "Summary";
            this.ResumeLayout(false);
        }

        private void ParseXml(string summaryXml) {
            // Hidden up front so they stay hidden unless ParseAccessKeys finds at least one entry.
            AccessKeysLabel.Hide();
            AccessKeysListBox.Hide();

            XmlDocument doc = new XmlDocument();
            // With no resolver, the document does not fetch external resources such as DTDs;
            // malformed input makes LoadXml throw out of the constructor.
            doc.XmlResolver = null;
            doc.LoadXml(summaryXml);

            XmlNode root = doc.FirstChild;
            if (root == null) {
                return;
            }

            // Only direct children of the first node are visited, so elements nested deeper are
            // not read here.
            for (XmlNode node = root.FirstChild; node != null; node = node.NextSibling) {
                // Unknown names are ignored, and a repeated name overwrites its field, so with two
                // title elements the second one shows.
                switch (node.Name) {
                    case "title":
                        TitleTextBox.Text = node.InnerText;
                        break;
                    case "url":
                        URLTextBox.Text = node.InnerText;
                        break;
                    case "frames":
                        FramesTextBox.Text = node.InnerText;
                        break;
                    case "links":
                        LinksTextBox.Text = node.InnerText;
                        break;
                    case "character_count":
                        CharactersTextBox.Text = node.InnerText;
                        break;
                    case "images":
                        ImagesTextBox.Text = node.InnerText;
                        break;
                    case "controls":
                        ControlsTextBox.Text = node.InnerText;
                        break;
                    case "tables":
                        TablesTextBox.Text = node.InnerText;
                        break;
                    case "feeds":
                        FeedsTextBox.Text = node.InnerText;
                        break;
                    case "access_keys":
                        // OuterXml keeps the access_keys element itself, so it becomes the root
                        // that ParseAccessKeys walks.
                        if (ParseAccessKeys(node.OuterXml)) {
                            AccessKeysLabel.Show();
                            AccessKeysListBox.Show();
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Children named access_key become list entries, for example key "A" with text "Home"
        /// gives "A, Home". A missing key attribute gives an empty string, so the entry is ",
        /// Home".
        /// </summary>
        private bool ParseAccessKeys(string accessKeyXml) {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(accessKeyXml);

            XmlNode root = doc.FirstChild;
            if (root == null) {
                return false;
            }

            for (XmlNode node = root.FirstChild; node != null; node = node.NextSibling) {
                if (node.Name == "access_key") {
                    XmlElement element = (XmlElement)node;
                    string entry = element.GetAttribute("key") + ", " + node.InnerText;
                    AccessKeysListBox.Items.Add(entry);
                }
            }

            // Counts every item in the list, including those added by an earlier access_keys
            // element, so a later empty one still returns true.
            return AccessKeysListBox.Items.Count > 0;
        }

        private void OKButton_Click(object sender, EventArgs e) {
            // Disposing the form closes the dialog.
            Dispose();
        }
    }
}
