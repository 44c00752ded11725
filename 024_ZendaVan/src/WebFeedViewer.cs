using System;
using System.Drawing;
using System.Windows.Forms;
using Pronto;
using Pronto.Controls;
using Pronto.StandardDialogs;


namespace ZendaVan
{
    /// <summary>
    /// Base form listing web feeds with their counts; subclasses supply the feeds and decide which
    /// of view, subscribe, unsubscribe, refresh and delete apply.
    /// </summary>
    public abstract class WebFeedViewer : System.Windows.Forms.Form
    {
        private FormReader FormReader;
        protected WebFeedItemViewer ItemViewer;
        public delegate void DoRefresh();
        protected DoRefresh RefreshRequest;
        protected WebBrowser_Strings Strings;
		protected System.Windows.Forms.Label labelWebFeeds;
		protected Pronto.Controls.ListBox WebFeedsList;
		protected System.Windows.Forms.Button ViewButton;
		protected System.Windows.Forms.Button CloseButton;
		protected System.Windows.Forms.Button UnsubButton;
		protected System.Windows.Forms.Button RefreshButton;
		protected System.Windows.Forms.Button SubscribeButton;
		protected System.Windows.Forms.Button DeleteButton;
        private System.ComponentModel.IContainer components;

        protected abstract void PopulateList(ListItem selItem);
        protected abstract WebFeedView GetView(int id);
        protected abstract bool Unsubscribe(ListItem selItem);
        protected abstract bool Subscribe(ListItem selItem);
        protected abstract bool DeleteItems(ListItem selItem);
        protected abstract bool HasSubsciptions();
        protected abstract bool CanSubscribe();
        protected abstract void DoReset();

        public WebFeedViewer(WebBrowser_Strings strings)
        {
            this.Strings = strings;
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // Localizing after InitializeComponent lets the texts from WebBrowser.xml replace the
            // designer's default captions.
            FormReader = new FormReader(this, false);
            FormReader.LocalizeControls("WebBrowser.xml", "WebFeedViewer");
            FormReader.SetDefaultButton(ViewButton);
            FormReader.SetCancelButton(CloseButton);

            // One item viewer lives for the whole life of this form, so it can be reopened by Show
            // after the list was closed.
            ItemViewer = new WebFeedItemViewer();
            ItemViewer.Owner = this;
        }

        /// <summary>
        /// A null method is accepted; the live viewer passes null because its items cannot be
        /// deleted.
        /// </summary>
        protected void SetDeleteItemMethod(WebFeedItemViewer.ActionFunc deleteItem)
        {
            ItemViewer.DeleteItem = deleteItem;
        }

        public void SetNavListenDLMethods(WebFeedItemViewer.ActionFunc nav, WebFeedItemViewer.ActionFunc listen, 
                                        WebFeedItemViewer.ActionFunc dl, WebFeedItemViewer.RetStrFunc getFn, string feStr)
        {
            ItemViewer.NavigateItem = nav;
            ItemViewer.ListenToItem = listen;
            ItemViewer.DownloadItem = dl;
            ItemViewer.GetFNFromUrl = getFn;
            ItemViewer.FileExistsStr = feStr;
        }

        /// <summary>
        /// The list is rebuilt before showing so the counts are current, and the item viewer comes
        /// back only if it was open before.
        /// </summary>
        public void Show()
        {
            UpdateList();
            base.Show();
            WebFeedsList.Focus();
            ItemViewer.ShowIfWasOpen();
        }

        /// <summary>
        /// Subclass state is cleared first, then both windows are hidden and the list emptied, so
        /// the next Show starts from nothing.
        /// </summary>
        public void Reset()
        {
            DoReset();
            ItemViewer.Hide();
            base.Hide();
            WebFeedsList.Items.Clear();
        }

        /// <summary>
        /// The selection is captured before Clear so PopulateList can select the same feed again
        /// after the rebuild.
        /// </summary>
        public void UpdateList()
        {
            WebBrowser.BeepStart();
            ListItem selItem = (ListItem)WebFeedsList.SelectedItem;
            WebFeedsList.Items.Clear();
            PopulateList(selItem);
            WebBrowser.BeepStop();
            // Buttons are checked after populating because they depend on whether the new list has
            // any entries.
            CheckButtons();
        }

        protected void AddToList(string title, int unread, int count, int id)
        {
            string str = GetViewStr(title, unread, count);
            WebFeedsList.Items.Add(new ListItem(id, title, unread, str));
        }

        protected void SetListIndex(int idx)
        {
            WebFeedsList.SelectedIndex = idx;
        }

        /// <summary>
        /// A negative unread picks the count-only format and a negative count picks the title-only
        /// format; for example, title "News", unread 3, count 10 gives "News (3/10)".
        /// </summary>
        private string GetViewStr(string title, int unread, int count)
        {
            string format;
            if (unread >= 0)
                format = Strings.WebFeedTitleAndUnreadCount;
            else if (count >= 0)
                format = Strings.WebFeedTitleAndCount;
            else
                format = Strings.WebFeedTitle;
            format = format.Replace("_TITLE_", title);
            // Every placeholder is replaced whichever format was chosen; tokens absent from the
            // format are simply left alone.
            format = format.Replace("_UNREAD_", unread.ToString());
            format = format.Replace("_COUNT_", count.ToString());
            return format;
        }

        private void CheckButtons()
        {
            // This tests for a non-empty list, not an actual selection; the click handlers still
            // check the selected item for null.
            bool itemSelected = (WebFeedsList.Items.Count > 0);
            ViewButton.Enabled = itemSelected;
            // Unsubscribe, refresh and delete are enabled only where the subclass has
            // subscriptions; subscribe only where it can subscribe.
            UnsubButton.Enabled = HasSubsciptions() ? itemSelected : false;
            SubscribeButton.Enabled = CanSubscribe() ? itemSelected : false;
            RefreshButton.Enabled = HasSubsciptions() ? itemSelected : false;
            DeleteButton.Enabled = HasSubsciptions() ? itemSelected : false;
        }

        private void CloseButton_Click(object sender, System.EventArgs e)
        {
            base.Hide();
        }

        private void RefreshButton_Click(object sender, System.EventArgs e)
        {
            if( RefreshRequest != null)
                RefreshRequest();
        }

        private void UnsubButton_Click(object sender, System.EventArgs e)
        {
            ListItem selItem = (ListItem)WebFeedsList.SelectedItem;
            if (selItem != null)
            {
                string msgStr = Strings.WebFeedUnsubscribeQu;
                msgStr = msgStr.Replace("_TITLE_", selItem.Title);
                // The second button is the default, so pressing enter cancels the destructive
                // action.
                MsgBox.Show(msgStr, MsgBox.enButtons.OKCancel, MsgBox.enDefaultBt.BtCancel,
                            new MsgBox.MsgBoxDone(unsubscribe_handler));
            }
        }

        /// <summary>
        /// The selection is read again when the dialog closes rather than captured when it opened.
        /// </summary>
        private void unsubscribe_handler(DialogResult result)
        {
            if (result == DialogResult.OK)
            {
                ListItem selItem = (ListItem)WebFeedsList.SelectedItem;
                if (selItem != null)
                {
                    WebBrowser.BeepStart();
                    if (Unsubscribe(selItem))
                    {
                        UpdateList();
                        WebBrowser.BeepStop();
                        WebFeedsList.Focus();
                    }
                    else
                    {
                        WebBrowser.BeepStop();
                        string str = Strings.WebFeedUnsubribedFailed.Replace("_TITLE_", selItem.Title);
                        MsgBox.ShowMessage(str, MsgBox.enMessageType.error);
                    }
                }
            }
        }

        private void ViewButton_Click(object sender, System.EventArgs e)
        {
            ListItem selItem = (ListItem)WebFeedsList.SelectedItem;
            if (selItem != null)
            {
                WebBrowser.BeepStart();
                WebFeedView view = GetView(selItem.Id);
                // A view with no first item is reported as empty instead of opening a blank item
                // viewer.
                if (view != null && view.FirstItem() != null)
                {
                    ItemViewer.SetView(view);
                    WebBrowser.BeepStop();
                    ItemViewer.Show();
                    // This list hides once the item viewer is shown, so only one of the two
                    // windows is visible at a time.
                    base.Hide();
                }
                else
                {
                    WebBrowser.BeepStop();
                    string str = Strings.WebFeedNoItems;
                    MsgBox.ShowMessage(str, MsgBox.enMessageType.hint);
                }
            }
        }

        private void Subscribebutton_Click(object sender, System.EventArgs e)
        {
            ListItem selItem = (ListItem)WebFeedsList.SelectedItem;
            bool subbed = false;
            if (selItem != null)
            {
                WebBrowser.BeepStart();
                subbed = Subscribe(selItem);
                WebBrowser.BeepStop();
            }
            // The failure message is also reached when nothing is selected, and then reads the
            // title of a null item.
            if (subbed)
            {
                WebFeedsList.Focus();
                string str = Strings.WebFeedSubscribed.Replace("_TITLE_", selItem.Title);
                MsgBox.ShowMessage(str, MsgBox.enMessageType.reply);
            }
            else
            {
                string str = Strings.WebFeedSubscribedFailed.Replace("_TITLE_", selItem.Title);
                MsgBox.ShowMessage(str, MsgBox.enMessageType.error);
            }
        }

        private void DeleteButton_Click(object sender, System.EventArgs e)
        {
            ListItem selItem = (ListItem)WebFeedsList.SelectedItem;
            if (selItem != null)
            {
                // The unread count appears in the question only when there are unread items.
                string msgStr = (selItem.Unread > 0) ? Strings.WebFeedDeleteItemsAndUnread :
                                                        Strings.WebFeedDeleteItems;
                msgStr = msgStr.Replace("_TITLE_", selItem.Title);
                msgStr = msgStr.Replace("_UNREAD_", selItem.Unread.ToString());
                MsgBox.Show(msgStr, MsgBox.enButtons.OKCancel, MsgBox.enDefaultBt.BtCancel,
                            new MsgBox.MsgBoxDone(delete_items_handler));
            }
        }

        private void delete_items_handler(DialogResult result)
        {
            if (result == DialogResult.OK)
            {
                ListItem selItem = (ListItem)WebFeedsList.SelectedItem;
                if (selItem != null)
                {
                    WebBrowser.BeepStart();
                    if (DeleteItems(selItem))
                    {
                        UpdateList();
                        WebBrowser.BeepStop();
                    }
                }
            }
            // Focus returns to the list whether the delete was confirmed, cancelled or failed.
            WebFeedsList.Focus();
        }

        // ListItem class
        protected class ListItem
        {
            /// <summary>
            /// Id is a channel id for the database viewer and an index into the feed array for the
            /// live viewer.
            /// </summary>
            private int _Id;
            private string _Title;
            private int _Unread;
            private string _Str;

            public int Id { get { return _Id; } }
            public string Title { get { return _Title; } }
            public int Unread { get { return _Unread; } }

            public ListItem(int channelId, string title, int unread, string str)
            {
                _Id = channelId;
                _Title = title;
                _Unread = unread;
                _Str = str;
            }

            /// <summary>
            /// The list box shows ToString, so the text built at creation time is what the user
            /// sees and hears.
            /// </summary>
            public override string ToString()
            {
                return _Str;
            }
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

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.labelWebFeeds = new System.Windows.Forms.Label();
			this.WebFeedsList = new Pronto.Controls.ListBox();
			this.ViewButton = new System.Windows.Forms.Button();
			this.CloseButton = new System.Windows.Forms.Button();
			this.UnsubButton = new System.Windows.Forms.Button();
			this.RefreshButton = new System.Windows.Forms.Button();
			this.SubscribeButton = new System.Windows.Forms.Button();
			this.DeleteButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// labelWebFeeds
			// 
			this.labelWebFeeds.Location = new System.Drawing.Point(3, 14);
			this.labelWebFeeds.Name = "labelWebFeeds";
			this.labelWebFeeds.Size = new System.Drawing.Size(79, 20);
			this.labelWebFeeds.Text = "Web Feeds:";
			// 
			// WebFeedsList
			// 
			this.WebFeedsList.Location = new System.Drawing.Point(88, 14);
			this.WebFeedsList.Name = "WebFeedsList";
			this.WebFeedsList.Size = new System.Drawing.Size(227, 114);
			this.WebFeedsList.TabIndex = 1;
			this.WebFeedsList.UseReadingVoiceForContent = true;
			// 
			// ViewButton
			// 
			this.ViewButton.Location = new System.Drawing.Point(3, 146);
			this.ViewButton.Name = "ViewButton";
			this.ViewButton.Size = new System.Drawing.Size(100, 20);
			this.ViewButton.TabIndex = 3;
			this.ViewButton.Text = "View";
			this.ViewButton.Click += new System.EventHandler(this.ViewButton_Click);
			// 
			// CloseButton
			// 
			this.CloseButton.Location = new System.Drawing.Point(215, 172);
			this.CloseButton.Name = "CloseButton";
			this.CloseButton.Size = new System.Drawing.Size(100, 20);
			this.CloseButton.TabIndex = 5;
			this.CloseButton.Text = "Close";
			this.CloseButton.Click += new System.EventHandler(this.CloseButton_Click);
			// 
			// UnsubButton
			// 
			this.UnsubButton.Enabled = false;
			this.UnsubButton.Location = new System.Drawing.Point(3, 172);
			this.UnsubButton.Name = "UnsubButton";
			this.UnsubButton.Size = new System.Drawing.Size(100, 20);
			this.UnsubButton.TabIndex = 6;
			this.UnsubButton.Text = "Unsubscribe";
			this.UnsubButton.Click += new System.EventHandler(this.UnsubButton_Click);
			// 
			// RefreshButton
			// 
			this.RefreshButton.Enabled = false;
			this.RefreshButton.Location = new System.Drawing.Point(109, 146);
			this.RefreshButton.Name = "RefreshButton";
			this.RefreshButton.Size = new System.Drawing.Size(100, 20);
			this.RefreshButton.TabIndex = 8;
			this.RefreshButton.Text = "Refresh Web Feeds";
			this.RefreshButton.Click += new System.EventHandler(this.RefreshButton_Click);
			// 
			// SubscribeButton
			// 
			this.SubscribeButton.Enabled = false;
			this.SubscribeButton.Location = new System.Drawing.Point(109, 172);
			this.SubscribeButton.Name = "SubscribeButton";
			this.SubscribeButton.Size = new System.Drawing.Size(100, 20);
			this.SubscribeButton.TabIndex = 10;
			this.SubscribeButton.Text = "Subscribe";
			this.SubscribeButton.Click += new System.EventHandler(this.Subscribebutton_Click);
			// 
			// DeleteButton
			// 
			this.DeleteButton.Enabled = false;
			this.DeleteButton.Location = new System.Drawing.Point(215, 146);
			this.DeleteButton.Name = "DeleteButton";
			this.DeleteButton.Size = new System.Drawing.Size(100, 20);
			this.DeleteButton.TabIndex = 12;
			this.DeleteButton.Text = "Delete Items";
			this.DeleteButton.Click += new System.EventHandler(this.DeleteButton_Click);
			// 
			// WebFeedViewer
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(318, 195);
			this.ControlBox = false;
			this.Controls.Add(this.DeleteButton);
			this.Controls.Add(this.SubscribeButton);
			this.Controls.Add(this.RefreshButton);
			this.Controls.Add(this.UnsubButton);
			this.Controls.Add(this.CloseButton);
			this.Controls.Add(this.ViewButton);
			this.Controls.Add(this.WebFeedsList);
			this.Controls.Add(this.labelWebFeeds);
			this.MaximizeBox = false;
			this.Name = "WebFeedViewer";
			this.Text = "WebFeedViewer";
			this.ResumeLayout(false);
		}
		#endregion
    }
}
