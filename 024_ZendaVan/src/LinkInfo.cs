/*
 * Shows a read-only dialog describing one link. The constructor builds and localizes the controls.
 * LoadInfo then fills the text and URL boxes from a small XML fragment and asks the history store
 * when that URL was last visited. Navigate to Link sends the owner browser to the URL in the
 * current window, and OK just closes. Both buttons dispose the form, so each instance is used
 * once.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace ZendaVan
{
	public class LinkInfo : System.Windows.Forms.Form
	{
    private Pronto.FormReader FormReader;
    private WebBrowser OwnerWebBrowser;

    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.Label LinkTextLabel;
    private Pronto.Controls.TextBox LinkTextTextBox;
    private Pronto.Controls.TextBox LinkURLTextBox;
    private System.Windows.Forms.Label LinkURLLabel;
    private Pronto.Controls.TextBox LastVisitedTextBox;
    private System.Windows.Forms.Label LastVisitedLabel;
    private System.Windows.Forms.Button NavigateButton;
    private System.Windows.Forms.Button OKButton;

    public LinkInfo(WebBrowser owner, string infoXml, HistoryDB history)
		{
      OwnerWebBrowser = owner;
			InitializeComponent();
      FormReader = new Pronto.FormReader(this, false);
      FormReader.LocalizeControls("WebBrowser.xml", null);
      FormReader.SetDefaultButton(OKButton);
      FormReader.SetCancelButton(OKButton);
      LoadInfo(infoXml, history);
		}

    private void LoadInfo(string infoXml, HistoryDB history)
    {
      XmlDocument doc = new XmlDocument();
      // No resolver is set, so external entities or DTDs referenced by the fragment are not
      // fetched.
      doc.XmlResolver = null;
      doc.LoadXml(infoXml);
      XmlNode nd = doc.FirstChild; if (nd == null) return;
      // Only the children of the document's first node are read. Names other than text and url are
      // ignored, and a repeated name overwrites the earlier value.
      nd = nd.FirstChild;
      while (nd != null)
      {
        switch (nd.Name)
        {
          case "text":
            LinkTextTextBox.Text = nd.InnerText;
          break;
          case "url":
            LinkURLTextBox.Text = nd.InnerText;
          break;
        }
        nd = nd.NextSibling;
      }

      DateTime lastVisited = history.GetLastVisited(LinkURLTextBox.Text);
      // MinValue marks a URL with no history entry, which leaves the Last Visited box blank.
      if (lastVisited != DateTime.MinValue)
      {
        LastVisitedTextBox.Text = lastVisited.ToString();
      }

    }

    private void NavigateButton_Click(object sender, System.EventArgs e)
    {
      if (OwnerWebBrowser != null)
      {
        OwnerWebBrowser.Navigate(LinkURLTextBox.Text, false);
      }
      Dispose();
    }

    private void OKButton_Click(object sender, System.EventArgs e)
    {
      Dispose();
    }

    #region Windows Form Designer generated code
    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      if( disposing )
      {
        if (components != null) 
        {
          components.Dispose();
        }
      }
      base.Dispose( disposing );
    }

    private void InitializeComponent()
		{
      this.LinkTextLabel = new System.Windows.Forms.Label();
      this.LinkTextTextBox = new Pronto.Controls.TextBox();
      this.LinkURLTextBox = new Pronto.Controls.TextBox();
      this.LinkURLLabel = new System.Windows.Forms.Label();
      this.LastVisitedTextBox = new Pronto.Controls.TextBox();
      this.LastVisitedLabel = new System.Windows.Forms.Label();
      this.NavigateButton = new System.Windows.Forms.Button();
      this.OKButton = new System.Windows.Forms.Button();
      this.SuspendLayout();
      // 
      // LinkTextLabel
      // 
      this.LinkTextLabel.Location = new System.Drawing.Point(3, 17);
      this.LinkTextLabel.Name = "LinkTextLabel";
      this.LinkTextLabel.Size = new System.Drawing.Size(100, 20);
      this.LinkTextLabel.Text = "Link Text:";
      // 
      // LinkTextTextBox
      // 
      this.LinkTextTextBox.Location = new System.Drawing.Point(109, 17);
      this.LinkTextTextBox.Name = "LinkTextTextBox";
      this.LinkTextTextBox.ReadOnly = true;
      this.LinkTextTextBox.Size = new System.Drawing.Size(206, 23);
      this.LinkTextTextBox.TabIndex = 0;
      this.LinkTextTextBox.UseReadingVoiceForContent = true;
      // 
      // LinkURLTextBox
      // 
      this.LinkURLTextBox.Location = new System.Drawing.Point(109, 46);
      this.LinkURLTextBox.Name = "LinkURLTextBox";
      this.LinkURLTextBox.ReadOnly = true;
      this.LinkURLTextBox.Size = new System.Drawing.Size(206, 23);
      this.LinkURLTextBox.TabIndex = 1;
      this.LinkURLTextBox.NonLiteraryContext = true;
      this.LinkURLTextBox.ParserControlData = Pronto.ParserControl.AllSymbols;
      // 
      // LinkURLLabel
      // 
      this.LinkURLLabel.Location = new System.Drawing.Point(3, 46);
      this.LinkURLLabel.Name = "LinkURLLabel";
      this.LinkURLLabel.Size = new System.Drawing.Size(100, 20);
      this.LinkURLLabel.Text = "Link URL:";
      // 
      // LastVisitedTextBox
      // 
      this.LastVisitedTextBox.Location = new System.Drawing.Point(109, 75);
      this.LastVisitedTextBox.Name = "LastVisitedTextBox";
      this.LastVisitedTextBox.ReadOnly = true;
      this.LastVisitedTextBox.Size = new System.Drawing.Size(206, 23);
      this.LastVisitedTextBox.TabIndex = 2;
      // 
      // LastVisitedLabel
      // 
      this.LastVisitedLabel.Location = new System.Drawing.Point(3, 75);
      this.LastVisitedLabel.Name = "LastVisitedLabel";
      this.LastVisitedLabel.Size = new System.Drawing.Size(100, 20);
      this.LastVisitedLabel.Text = "Last Visited:";
      // 
      // NavigateButton
      // 
      this.NavigateButton.Location = new System.Drawing.Point(109, 104);
      this.NavigateButton.Name = "NavigateButton";
      this.NavigateButton.Size = new System.Drawing.Size(206, 20);
      this.NavigateButton.TabIndex = 3;
      this.NavigateButton.Text = "Navigate to Link";
      this.NavigateButton.Click += new System.EventHandler(this.NavigateButton_Click);
      // 
      // OKButton
      // 
      this.OKButton.Location = new System.Drawing.Point(109, 152);
      this.OKButton.Name = "OKButton";
      this.OKButton.Size = new System.Drawing.Size(90, 20);
      this.OKButton.TabIndex = 4;
      this.OKButton.Text = "OK";
      this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
      // 
      // LinkInfo
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
      this.AutoScroll = true;
      this.ClientSize = new System.Drawing.Size(318, 175);
      this.Controls.Add(this.OKButton);
      this.Controls.Add(this.NavigateButton);
      this.Controls.Add(this.LastVisitedTextBox);
      this.Controls.Add(this.LastVisitedLabel);
      this.Controls.Add(this.LinkURLTextBox);
      this.Controls.Add(this.LinkURLLabel);
      this.Controls.Add(this.LinkTextTextBox);
      this.Controls.Add(this.LinkTextLabel);
      this.Name = "LinkInfo";
      this.Text = "Link Information";
      this.ResumeLayout(false);
    }
		#endregion
  }
}
