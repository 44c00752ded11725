/*
 * Subscribes to a web feed from an address typed by the user. OK trims the address, loads the
 * feed, adds it to the feed store and tells the catcher a subscription was added, then hides and
 * reports the feed's title. On any failure it keeps the dialog open, refocuses the box and shows a
 * warning naming the address. An empty address simply hides the form, like Cancel.
 */
using System;
using System.Windows.Forms;
using Pronto;

namespace ZendaVan
{
  public class WebFeedAdd : System.Windows.Forms.Form
  {
    private Pronto.FormReader FormReader;
    private WebFeedDB DB;
    private WebFeedCatcher Catcher;
    private WebBrowser_Strings Strings;
    
    /// <summary> 
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.Button OkButton;
    private System.Windows.Forms.Button CancelButton;
    private System.Windows.Forms.Label FeedUrlLabel;
    private Pronto.Controls.TextBox FeedUrlTextBox;
  
    public WebFeedAdd(WebFeedDB db, WebFeedCatcher catcher, WebBrowser_Strings strings)
    {
      DB = db;
      Catcher = catcher;
      Strings = strings;
      InitializeComponent();
      FormReader = new Pronto.FormReader(this, false);
      FormReader.LocalizeControls("WebBrowser.xml", null);
      FormReader.SetDefaultButton(OkButton);
      FormReader.SetCancelButton(CancelButton);
    }
    
    new public void Show()
    {
      FeedUrlTextBox.Focus();
      base.Show();
    }
    
    private void OkButton_Click(object sender, System.EventArgs e)
    {
      bool subscribed = false;
      WebFeed wf = null;
      string s = FeedUrlTextBox.Text.Trim();
      
      if (s.Length == 0)
      {
        Hide();
        return;
      }

      // With no store, subscribed stays false and the failure warning is shown.
      if (DB != null)
      {
        wf = new WebFeed();
        WebBrowser.BeepStart();
        // Add runs only after Load succeeds, and the catcher is notified only when both succeed.
        // BeepStart and BeepStop bracket the load and add.
        if ((wf.Load(s)) && (DB.Add(wf, true)))
        {
          subscribed = true;
          Catcher.SubscriptionAdded();
        }
        WebBrowser.BeepStop();
      }
      
      if (subscribed)
      {
        Hide();
        // wf is non-null here because subscribed is set only inside the block that creates it.
        string msg = Strings.WebFeedSubscribed.Replace("_TITLE_", wf.Title);
        Pronto.StandardDialogs.MsgBox.ShowMessage(msg, Pronto.StandardDialogs.MsgBox.enMessageType.reply); 
      }
      else // failed
      {
        FeedUrlTextBox.Focus();
        string msg = Strings.WebFeedAddFailed.Replace("_URL_", s);
        Pronto.StandardDialogs.MsgBox.ShowMessage(msg, Pronto.StandardDialogs.MsgBox.enMessageType.warning); 
      }
    }

    private void CancelButton_Click(object sender, System.EventArgs e)
    {
      Hide();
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
    #endregion

    #region Windows Designer
    private void InitializeComponent()
    {
      this.OkButton = new System.Windows.Forms.Button();
      this.CancelButton = new System.Windows.Forms.Button();
      this.FeedUrlLabel = new System.Windows.Forms.Label();
      this.FeedUrlTextBox = new Pronto.Controls.TextBox();
      this.SuspendLayout();
      // 
      // OkButton
      // 
      this.OkButton.Location = new System.Drawing.Point(3, 54);
      this.OkButton.Name = "OkButton";
      this.OkButton.Size = new System.Drawing.Size(72, 20);
      this.OkButton.TabIndex = 0;
      this.OkButton.Text = "Ok";
      this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
      // 
      // CancelButton
      // 
      this.CancelButton.Location = new System.Drawing.Point(243, 54);
      this.CancelButton.Name = "CancelButton";
      this.CancelButton.Size = new System.Drawing.Size(72, 20);
      this.CancelButton.TabIndex = 1;
      this.CancelButton.Text = "Cancel";
      this.CancelButton.Click += new System.EventHandler(this.CancelButton_Click);
      // 
      // FeedUrlLabel
      // 
      this.FeedUrlLabel.Location = new System.Drawing.Point(3, 25);
      this.FeedUrlLabel.Name = "FeedUrlLabel";
      this.FeedUrlLabel.Size = new System.Drawing.Size(124, 20);
      this.FeedUrlLabel.Text = "Web Feed Address:";
      // 
      // FeedUrlTextBox
      // 
      this.FeedUrlTextBox.Location = new System.Drawing.Point(133, 25);
      this.FeedUrlTextBox.Name = "FeedUrlTextBox";
      this.FeedUrlTextBox.Size = new System.Drawing.Size(182, 23);
      this.FeedUrlTextBox.TabIndex = 3;
      this.FeedUrlTextBox.NonLiteraryContext = true;
      this.FeedUrlTextBox.ParserControlData = Pronto.ParserControl.AllSymbols;
      // 
      // WebFeedAdd
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
      this.AutoScroll = true;
      this.ClientSize = new System.Drawing.Size(318, 85);
      this.ControlBox = false;
      this.Controls.Add(this.FeedUrlTextBox);
      this.Controls.Add(this.FeedUrlLabel);
      this.Controls.Add(this.CancelButton);
      this.Controls.Add(this.OkButton);
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "WebFeedAdd";
      this.Text = "WebFeedAdd";
      this.ResumeLayout(false);
    }
    #endregion
  }
}
