using System;
using System.Windows.Forms;
using System.IO;
using System.Runtime.InteropServices;
using Pronto;
using Pronto.Controls;

namespace ZendaVan
{
  public class Open : System.Windows.Forms.Form
  {
    private Pronto.FormReader FormReader;

    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.Button OKButton;
    private Pronto.Controls.TextBox AddressBox;
    private System.Windows.Forms.Label AddrLabel;
    private System.Windows.Forms.Button CancelButton;
    private System.Windows.Forms.CheckBox NewWindowCheckBox;
    private WebBrowser OwnerWebBrowser;
  
    public Open(WebBrowser owner)
    {
      OwnerWebBrowser = owner;
      InitializeComponent();

      FormReader = new Pronto.FormReader(this, false);
      FormReader.LocalizeControls("WebBrowser.xml", null);
      FormReader.SetDefaultButton(OKButton);
      FormReader.SetCancelButton(CancelButton);
    }

    private void OKButton_Click(object sender, System.EventArgs e)
    {
      string Url = AddressBox.Text;
      string prefix = "file://";
      try
      {
        if ((Url.Length > 0) && (Url.Substring(0, prefix.Length).ToLower() == prefix))
        {
          string path = Url.Substring(prefix.Length);
          if (path.Substring(0, 1) != "\\") path = "\\" + path;
          if (!File.Exists(path))
          {
            // Returns without hiding. msgbox_done puts focus back in the address box once the
            // message is dismissed.
            Pronto.StandardDialogs.MsgBox.Show(OwnerWebBrowser.Strings.FileDoesNotExistMsg,
              Pronto.StandardDialogs.MsgBox.enButtons.OK,
              Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK,
              new Pronto.StandardDialogs.MsgBox.MsgBoxDone(msgbox_done));
            return;
          }
          Url = prefix + path;
        }
      }
      catch (Exception)
      {
      }

      OwnerWebBrowser.SuppressActivateMsg = true;
      OwnerWebBrowser.Navigate(Url, NewWindowCheckBox.Checked);       
      
      Hide();
    }

    private void msgbox_done(DialogResult result)
    {
      AddressBox.Focus();
    }

    private void CancelButton_Click(object sender, System.EventArgs e)
    {
      Hide();
    }
    
    new public void Show()
    {
      NewWindowCheckBox.Checked = false;
      base.Show();
      AddressBox.Focus();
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
      this.OKButton = new System.Windows.Forms.Button();
      this.AddressBox = new Pronto.Controls.TextBox();
      this.AddrLabel = new System.Windows.Forms.Label();
      this.CancelButton = new System.Windows.Forms.Button();
      this.NewWindowCheckBox = new System.Windows.Forms.CheckBox();
      this.SuspendLayout();
      // 
      // OKButton
      // 
      this.OKButton.Location = new System.Drawing.Point(4, 101);
      this.OKButton.Name = "OKButton";
      this.OKButton.Size = new System.Drawing.Size(67, 20);
      this.OKButton.TabIndex = 4;
      this.OKButton.Text = "OK";
      this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
      // 
      // AddressBox
      // 
      this.AddressBox.Location = new System.Drawing.Point(71, 14);
      this.AddressBox.Name = "AddressBox";
      this.AddressBox.Size = new System.Drawing.Size(244, 23);
      this.AddressBox.TabIndex = 3;
      this.AddressBox.NonLiteraryContext = true;
      this.AddressBox.ParserControlData = Pronto.ParserControl.AllSymbols;
      // 
      // AddrLabel
      // 
      this.AddrLabel.Location = new System.Drawing.Point(4, 14);
      this.AddrLabel.Name = "AddrLabel";
      this.AddrLabel.Size = new System.Drawing.Size(67, 20);
      this.AddrLabel.Text = "Address:";
      // 
      // CancelButton
      // 
      this.CancelButton.Location = new System.Drawing.Point(248, 101);
      this.CancelButton.Name = "CancelButton";
      this.CancelButton.Size = new System.Drawing.Size(67, 20);
      this.CancelButton.TabIndex = 6;
      this.CancelButton.Text = "Cancel";
      this.CancelButton.Click += new System.EventHandler(this.CancelButton_Click);
      // 
      // NewWindowCheckBox
      // 
      this.NewWindowCheckBox.Location = new System.Drawing.Point(71, 43);
      this.NewWindowCheckBox.Name = "NewWindowCheckBox";
      this.NewWindowCheckBox.Size = new System.Drawing.Size(244, 20);
      this.NewWindowCheckBox.TabIndex = 8;
      this.NewWindowCheckBox.Text = "Open Page In New Window";
      // 
      // Open
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
      this.AutoScroll = true;
      this.ClientSize = new System.Drawing.Size(318, 124);
      this.Controls.Add(this.NewWindowCheckBox);
      this.Controls.Add(this.CancelButton);
      this.Controls.Add(this.OKButton);
      this.Controls.Add(this.AddressBox);
      this.Controls.Add(this.AddrLabel);
      this.Name = "Open";
      this.Text = "Open";
      this.ResumeLayout(false);
    }
    #endregion
  }
}
