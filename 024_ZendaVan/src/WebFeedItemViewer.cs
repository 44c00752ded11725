/*
 * Shows one feed entry at a time from a WebFeedView and lets the user step through, delete, open,
 * play or download it. Navigation moves the view's cursor, then redraws from View.GetItem, which
 * also recomputes which buttons apply. The form performs none of the actions itself. The owner
 * supplies DeleteItem, NavigateItem, ListenToItem, DownloadItem and GetFNFromUrl, and each button
 * does nothing while its delegate is null. Back requires the owner form to be a WebFeedViewer.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using IPCControl;
using Pronto;
using Pronto.StandardDialogs;
namespace ZendaVan
{
	public class WebFeedItemViewer : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.Label TitleLabel;
		private Pronto.Controls.TextBox TitleTextBox;
		private Pronto.Controls.TextBox DateTextBox;
		private System.Windows.Forms.Label DateLabel;
		private Pronto.Controls.TextBox DescTextBox;
		private System.Windows.Forms.Label DescLabel;
		private Pronto.Controls.TextBox ChannelTextBox;
		private System.Windows.Forms.Label ChannelLabel;
		private System.Windows.Forms.Button MoreButton;
		private System.Windows.Forms.Button ListenButton;
		private System.Windows.Forms.Button DeleteButton;
		private System.Windows.Forms.Button NextButton;
		private System.Windows.Forms.Button PrevButton;
		private System.Windows.Forms.Button BackButton;
		private System.Windows.Forms.Button DownloadButton;

		private FormReader FormReader;

		private WebFeedView View;

		/// <summary>
		/// The bool results of these callbacks are ignored by this form.
		/// </summary>
		public delegate bool ActionFunc(string str);
		public delegate string RetStrFunc(string str);
		public ActionFunc DeleteItem = null;
		public ActionFunc NavigateItem = null;
		public ActionFunc ListenToItem = null;
		public ActionFunc DownloadItem = null;
		public RetStrFunc GetFNFromUrl = null;
		/// <summary>
		/// Question shown before overwriting an already downloaded file; DLCallback acts on the
		/// answer.
		/// </summary>
		public string FileExistsStr;

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			this.TitleLabel = new System.Windows.Forms.Label();
			this.TitleTextBox = new Pronto.Controls.TextBox();
			this.DateTextBox = new Pronto.Controls.TextBox();
			this.DateLabel = new System.Windows.Forms.Label();
			this.DescTextBox = new Pronto.Controls.TextBox();
			this.DescLabel = new System.Windows.Forms.Label();
			this.ChannelTextBox = new Pronto.Controls.TextBox();
			this.ChannelLabel = new System.Windows.Forms.Label();
			this.MoreButton = new System.Windows.Forms.Button();
			this.ListenButton = new System.Windows.Forms.Button();
			this.DeleteButton = new System.Windows.Forms.Button();
			this.NextButton = new System.Windows.Forms.Button();
			this.PrevButton = new System.Windows.Forms.Button();
			this.BackButton = new System.Windows.Forms.Button();
			this.DownloadButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// TitleLabel
			// 
			this.TitleLabel.Location = new System.Drawing.Point(3, 26);
			this.TitleLabel.Name = "TitleLabel";
			this.TitleLabel.Size = new System.Drawing.Size(67, 20);
			this.TitleLabel.Text = "Title:";
			// 
			// TitleTextBox
			// 
			this.TitleTextBox.Location = new System.Drawing.Point(76, 26);
			this.TitleTextBox.Name = "TitleTextBox";
			this.TitleTextBox.ReadOnly = true;
			this.TitleTextBox.Size = new System.Drawing.Size(239, 23);
			this.TitleTextBox.TabIndex = 1;
			this.TitleTextBox.UseReadingVoiceForContent = true;
			// 
			// DateTextBox
			// 
			this.DateTextBox.Location = new System.Drawing.Point(76, 55);
			this.DateTextBox.Name = "DateTextBox";
			this.DateTextBox.ReadOnly = true;
			this.DateTextBox.Size = new System.Drawing.Size(239, 23);
			this.DateTextBox.TabIndex = 3;
			// 
			// DateLabel
			// 
			this.DateLabel.Location = new System.Drawing.Point(3, 55);
			this.DateLabel.Name = "DateLabel";
			this.DateLabel.Size = new System.Drawing.Size(67, 20);
			this.DateLabel.Text = "Date:";
			// 
			// DescTextBox
			// 
			this.DescTextBox.Location = new System.Drawing.Point(76, 84);
			this.DescTextBox.Multiline = true;
			this.DescTextBox.Name = "DescTextBox";
			this.DescTextBox.ReadOnly = true;
			this.DescTextBox.Size = new System.Drawing.Size(239, 23);
			this.DescTextBox.TabIndex = 6;
			this.DescTextBox.UseReadingVoiceForContent = true;
			// 
			// DescLabel
			// 
			this.DescLabel.Location = new System.Drawing.Point(3, 84);
			this.DescLabel.Name = "DescLabel";
			this.DescLabel.Size = new System.Drawing.Size(67, 20);
			this.DescLabel.Text = "Description:";
			// 
			// ChannelTextBox
			// 
			this.ChannelTextBox.Location = new System.Drawing.Point(76, 113);
			this.ChannelTextBox.Name = "ChannelTextBox";
			this.ChannelTextBox.ReadOnly = true;
			this.ChannelTextBox.Size = new System.Drawing.Size(239, 23);
			this.ChannelTextBox.TabIndex = 9;
			this.ChannelTextBox.UseReadingVoiceForContent = true;
			// 
			// ChannelLabel
			// 
			this.ChannelLabel.Location = new System.Drawing.Point(3, 113);
			this.ChannelLabel.Name = "ChannelLabel";
			this.ChannelLabel.Size = new System.Drawing.Size(67, 20);
			this.ChannelLabel.Text = "Channel:";
			// 
			// MoreButton
			// 
			this.MoreButton.Enabled = false;
			this.MoreButton.Location = new System.Drawing.Point(3, 151);
			this.MoreButton.Name = "MoreButton";
			this.MoreButton.Size = new System.Drawing.Size(72, 20);
			this.MoreButton.TabIndex = 11;
			this.MoreButton.Text = "More...";
			this.MoreButton.Click += new System.EventHandler(this.MoreButton_Click);
			// 
			// ListenButton
			// 
			this.ListenButton.Enabled = false;
			this.ListenButton.Location = new System.Drawing.Point(81, 151);
			this.ListenButton.Name = "ListenButton";
			this.ListenButton.Size = new System.Drawing.Size(72, 20);
			this.ListenButton.TabIndex = 12;
			this.ListenButton.Text = "Listen";
			this.ListenButton.Click += new System.EventHandler(this.ListenButton_Click);
			// 
			// DeleteButton
			// 
			this.DeleteButton.Enabled = false;
			this.DeleteButton.Location = new System.Drawing.Point(243, 151);
			this.DeleteButton.Name = "DeleteButton";
			this.DeleteButton.Size = new System.Drawing.Size(72, 20);
			this.DeleteButton.TabIndex = 13;
			this.DeleteButton.Text = "Delete";
			this.DeleteButton.Click += new System.EventHandler(this.DeleteButton_Click);
			// 
			// NextButton
			// 
			this.NextButton.Location = new System.Drawing.Point(3, 172);
			this.NextButton.Name = "NextButton";
			this.NextButton.Size = new System.Drawing.Size(72, 20);
			this.NextButton.TabIndex = 14;
			this.NextButton.Text = "Next";
			this.NextButton.Click += new System.EventHandler(this.NextButton_Click);
			// 
			// PrevButton
			// 
			this.PrevButton.Location = new System.Drawing.Point(81, 172);
			this.PrevButton.Name = "PrevButton";
			this.PrevButton.Size = new System.Drawing.Size(72, 20);
			this.PrevButton.TabIndex = 15;
			this.PrevButton.Text = "Previous";
			this.PrevButton.Click += new System.EventHandler(this.PrevButton_Click);
			// 
			// BackButton
			// 
			this.BackButton.Location = new System.Drawing.Point(243, 172);
			this.BackButton.Name = "BackButton";
			this.BackButton.Size = new System.Drawing.Size(72, 20);
			this.BackButton.TabIndex = 16;
			this.BackButton.Text = "Back";
			this.BackButton.Click += new System.EventHandler(this.BackButton_Click);
			// 
			// DownloadButton
			// 
			this.DownloadButton.Enabled = false;
			this.DownloadButton.Location = new System.Drawing.Point(159, 151);
			this.DownloadButton.Name = "DownloadButton";
			this.DownloadButton.Size = new System.Drawing.Size(72, 20);
			this.DownloadButton.TabIndex = 21;
			this.DownloadButton.Text = "Download";
			this.DownloadButton.Click += new System.EventHandler(this.DownloadButton_Click);
			// 
			// WebFeedItemViewer
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(318, 195);
			this.ControlBox = false;
			this.Controls.Add(this.DownloadButton);
			this.Controls.Add(this.BackButton);
			this.Controls.Add(this.PrevButton);
			this.Controls.Add(this.NextButton);
			this.Controls.Add(this.DeleteButton);
			this.Controls.Add(this.ListenButton);
			this.Controls.Add(this.MoreButton);
			this.Controls.Add(this.ChannelTextBox);
			this.Controls.Add(this.ChannelLabel);
			this.Controls.Add(this.DescTextBox);
			this.Controls.Add(this.DescLabel);
			this.Controls.Add(this.DateTextBox);
			this.Controls.Add(this.DateLabel);
			this.Controls.Add(this.TitleTextBox);
			this.Controls.Add(this.TitleLabel);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "WebFeedItemViewer";
			this.Text = "WebFeedItemViewer";
			this.ResumeLayout(false);

		}
		#endregion
		
		//------------------------------ConstructorsAndDestructors------------------------------//
		public WebFeedItemViewer()
		{
			InitializeComponent();
			FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("WebBrowser.xml", null);
			FormReader.SetDefaultButton(NextButton);
			FormReader.SetCancelButton(BackButton);
		}

		//-------------------------------------Methods------------------------------------------//
		public void SetView(WebFeedView view)
		{
			// Setting a view jumps to its first item; a null view leaves the display as it was.
			View = view;
			if (View != null)
			{
				UpdateView(View.FirstItem());
			}
		}
		public new void Show()
		{
			if (View != null)
			{
				UpdateView(View.GetItem());
			}
			base.Show();
		}
		public void ShowIfWasOpen()
		{
			// Re-shows the form, refreshing the current item, only when it is visible and the view
			// is writable; otherwise it hides.
			if ((View != null) && (Visible) && (View.IsReadOnly() == false))
			{
				this.Show();
			} else {
				this.Hide();
			}
		}

		/// <summary>
		/// A null item leaves the old text in place but still updates the buttons.
		/// </summary>
		private void UpdateView(WebFeedItem item)
		{
			if (item != null)
			{
				TitleTextBox.Text = item.Title;
				// ToLocalTime treats PubDate as UTC and shows it in local time.
				DateTextBox.Text = item.PubDate.ToLocalTime().ToString();
				DescTextBox.Text = item.Desc;
				ChannelTextBox.Text = item.Channel.Title;
			}
			TitleTextBox.Focus();
			UpdateButtons(item);
		}
		private void UpdateButtons(WebFeedItem item)
		{
			NextButton.Enabled = View.HasNext();
			PrevButton.Enabled = View.HasPrev();
			DeleteButton.Enabled = !View.IsReadOnly();
			ListenButton.Enabled = false;
			DownloadButton.Enabled = false;
			MoreButton.Enabled = false;
			if (item != null)
			{
				bool IsIt = false;
				// The enclosure's lower-cased extension decides the media buttons: ".MP3" allows
				// Listen and Download, while ".mp4" or ".m4a" allow only Download.
				if (item.Enc != null && item.Enc != "")
				{
					string ext = System.IO.Path.GetExtension(item.Enc).ToLower();
					bool isMp3 = ext == ".mp3";
					bool isMp4 = ext == ".mp4";
					bool isM4a = ext == ".m4a";
					ListenButton.Enabled = isMp3;
					DownloadButton.Enabled = isMp3 || isMp4 || isM4a;
					// When the link is that same media enclosure, More is disabled, and the media
					// is reached only through Listen or Download.
					IsIt = (isMp3 || isMp4 || isM4a) && (item.Enc == item.Link);
				}
				MoreButton.Enabled = item.Link != null && item.Link != "" && !IsIt;
			}
		}
		private void NextButton_Click(object sender, System.EventArgs e)
		{
			Next();}
		private void Next()
		{
			WebBrowser.BeepStart();
			View.NextItem();
			UpdateView(View.GetItem());
			WebBrowser.BeepStop();
		}
		private void PrevButton_Click(object sender, System.EventArgs e)
		{
			Prev();
		}
		private void Prev ()
		{
			WebBrowser.BeepStart();
			View.PrevItem ();
			UpdateView(View.GetItem());
			WebBrowser.BeepStop();
		}
		private void BackButton_Click(object sender, System.EventArgs e)
		{
			Back();
		}
		private void Back()
		{
			// Owner must be a WebFeedViewer; with a null owner or another form type this line
			// throws.
			WebFeedViewer Parent = (WebFeedViewer)(Owner);
			Parent.Show();
			this.Hide();
		}
		private void DeleteButton_Click(object sender, System.EventArgs e)
		{
			WebFeedItem item = View.GetItem();
			// Neighbour state is read before DeleteItem runs, since the deletion can change what
			// the view reports. The viewer then moves to the next item, else the previous one,
			// else back to the list.
			bool HasNext = View.HasNext();
			bool HasPrev = View.HasPrev();
			if ((DeleteItem != null) && (item != null))
			{
				WebBrowser.BeepStart();
				DeleteItem(item.Guid);
				if (HasNext)
				{
					Next();
				}
				else if (HasPrev)
				{
					Prev();
				}
				else
				{
					Back();
				}
				WebBrowser.BeepStop();
			}
		}
		private void MoreButton_Click(object sender, System.EventArgs e)
		{
			WebFeedItem item = View.GetItem();
			if ((NavigateItem != null) && (item != null))
			{
				NavigateItem(GetFullUrl(item));
			}
		}
		private string GetFullUrl(WebFeedItem item)
		{
			// An item without a channel gets an empty feed Url, and WebFeed.GetFullUrl combines
			// the two.
			string feedUrl = (item.Channel != null)? item.Channel.FeedUrl : "";
			return WebFeed.GetFullUrl(feedUrl, item.Link);
		}
		private void ListenButton_Click(object sender, System.EventArgs e)
		{
			WebFeedItem item = View.GetItem();
			if ((ListenToItem != null) && (item != null))
			{
				ListenToItem(item.Enc);
				TitleTextBox.Focus();
			}
		}
		private void DownloadButton_Click(object sender, System.EventArgs e)
		{
			WebFeedItem item = View.GetItem();
			if ((DownloadItem != null) && (item != null) && (GetFNFromUrl != null))
			{
				string link = item.Enc;
				string fn = GetFNFromUrl(link);
				// An existing file triggers a Yes/No question defaulting to No, and in that case
				// the download starts only in DLCallback.
				if (System.IO.File.Exists(fn))
				{
					MsgBox.Show(FileExistsStr, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtNo, new MsgBox.MsgBoxDone(DLCallback));
				}
				else
				{
					DownloadItem(link);
					TitleTextBox.Focus();
				}
			}
		}
		private void DLCallback (DialogResult result)
		{
			if (result == DialogResult.Yes)
			{
				// Reads the current item again when the answer arrives, then deletes the existing
				// file and starts the download anew.
				WebFeedItem item = View.GetItem();
				if ((DownloadItem != null) && (item != null) && (GetFNFromUrl != null))
				{
					string link = item.Enc;
					string fn = GetFNFromUrl(link);
					System.IO.File.Delete(fn);
					DownloadItem(link);
					TitleTextBox.Focus();
				}
			}
		}
	}
}
