/*
 * Lists the owner browser's open windows and lets the user close one. Selection changes go
 * straight to the owner's handler, and the close button asks the owner to close its current
 * window. The button is enabled only while more than one window is listed, so the last one cannot
 * be closed here.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZendaVan
{
  public class Windows : System.Windows.Forms.Form
  {
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.Label label1;
    /// <summary>
    /// Public so other classes can reach it; nothing in this class adds items.
    /// </summary>
    public Pronto.Controls.ListBox BrowsersListBox;
    private System.Windows.Forms.Button OKButton;
    private System.Windows.Forms.Button CloseButton;
    private Pronto.FormReader FormReader;
    private WebBrowser OwnerWebBrowser;
  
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
      this.label1 = new System.Windows.Forms.Label();
      this.BrowsersListBox = new Pronto.Controls.ListBox();
      this.OKButton = new System.Windows.Forms.Button();
      this.CloseButton = new System.Windows.Forms.Button();
      this.SuspendLayout();
      // 
      // label1
      // 
      this.label1.Location = new System.Drawing.Point(3, 12);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(67, 20);
      this.label1.Text = "Windows:";
      // 
      // BrowsersListBox
      // 
      this.BrowsersListBox.Location = new System.Drawing.Point(70, 12);
      this.BrowsersListBox.Name = "BrowsersListBox";
      this.BrowsersListBox.Size = new System.Drawing.Size(245, 98);
      this.BrowsersListBox.TabIndex = 0;
      // 
      // OKButton
      // 
      this.OKButton.Location = new System.Drawing.Point(70, 152);
      this.OKButton.Name = "OKButton";
      this.OKButton.Size = new System.Drawing.Size(176, 20);
      this.OKButton.TabIndex = 2;
      this.OKButton.Text = "OK";
      this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
      // 
      // CloseButton
      // 
      this.CloseButton.Location = new System.Drawing.Point(70, 116);
      this.CloseButton.Name = "CloseButton";
      this.CloseButton.Size = new System.Drawing.Size(245, 20);
      this.CloseButton.TabIndex = 1;
      this.CloseButton.Text = "Close Selected Window";
      this.CloseButton.Click += new System.EventHandler(this.CloseButton_Click);
      // 
      // Windows
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
      this.AutoScroll = true;
      this.ClientSize = new System.Drawing.Size(318, 175);
      this.Controls.Add(this.CloseButton);
      this.Controls.Add(this.OKButton);
      this.Controls.Add(this.label1);
      this.Controls.Add(this.BrowsersListBox);
      this.Name = "Windows";
      this.Text = "Windows";
      this.ResumeLayout(false);
    }

    public Windows(WebBrowser owner)
    {
      OwnerWebBrowser = owner;
      InitializeComponent();
      BrowsersListBox.SelectedIndexChanged += 
        new System.EventHandler(OwnerWebBrowser.BrowsersListBox_SelectedIndexChanged);
      FormReader = new Pronto.FormReader(this, false);
      FormReader.LocalizeControls("WebBrowser.xml", null);
      FormReader.SetDefaultButton(OKButton);
      // OK is both the default and the cancel button, so Enter and Escape both just hide the form.
      FormReader.SetCancelButton(OKButton);

    }

    private void OKButton_Click(object sender, System.EventArgs e)
    {
      Hide();
    }
      
    new public void Show()
    {
      CloseButton.Enabled = (BrowsersListBox.Items.Count > 1);
      base.Show();
      BrowsersListBox.Focus();
    }

    private void CloseButton_Click(object sender, System.EventArgs e)
    {
      if (OwnerWebBrowser != null)
      {
        OwnerWebBrowser.CloseCurrentWindow();
        CloseButton.Enabled = (BrowsersListBox.Items.Count > 1);
      }
    }

  }
}
