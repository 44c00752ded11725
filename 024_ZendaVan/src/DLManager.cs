/*
 * Keeps a persistent list of interrupted downloads and lets the user resume or delete them from a
 * small form. The host reports the active download through OnStart and Update, which fill
 * CurrentDl. OnPause writes CurrentDl to the XmlDB, while OnCancel and OnComplete remove its
 * record by Url. Show rebuilds the list from the database and prunes records whose file is gone.
 * Resume hands the chosen Url and file back through the OnResume event.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Pronto;
using ZendaVan;

namespace ZendaVan
{
	public class DLManager : System.Windows.Forms.Form
	{
		//------------------------------Variables------------------------------//
		private FormReader FormReader;
		/// <summary>
		/// Static, so every DLManager instance shares the template last passed to a constructor;
		/// DLMgrItem.ToString reads it to build each list line.
		/// </summary>
		private static string ListItemString;
		public delegate void ResumeFunc(string url, string fn);
		/// <summary>
		/// The download in progress; the same object is mutated rather than replaced, and it is
		/// what OnPause saves.
		/// </summary>
		private DLMgrItem CurrentDl;
		private XmlDB<DLMgrItem> DLMgrDB;
		public event ResumeFunc OnResume;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox DLListBox;
		private System.Windows.Forms.Button ResumeButton;
		private System.Windows.Forms.Button DeleteButton;
		private System.Windows.Forms.Button DeleteAllButton;
		private System.Windows.Forms.Button OKButton;
		/// <summary>
		/// One saved download; its Url doubles as its database id through GetId.
		/// </summary>
		private class DLMgrItem : IXmlDBItem<DLMgrItem>
		{
			public string Url;
			public string File;
			public double Progress;
			public DLMgrItem ()
			{
			}
			public DLMgrItem (string url, string fn, double progress)
			{
				Url = url;
				File = fn;
				Progress = progress;
			}
			public string GetId ()
			{
				return (Url);
			}
			public void Copy (DLMgrItem obj)
			{
				Url = obj.Url;
				File = obj.File;
				Progress = obj.Progress;
			}
			/// <summary>
			/// Fills the _FILE_ and _PROGRESS_ placeholders: with template "_FILE_ (_PROGRESS_%)",
			/// File "/d/show.mp3" and Progress 42.5 the line reads "show.mp3 (42.5%)" when the
			/// culture uses a dot as decimal separator.
			/// </summary>
			public override string ToString()
			{
				string fn = System.IO.Path.GetFileName (File);
				string str = DLManager.ListItemString.Replace ("_FILE_", fn);
				str = str.Replace ("_PROGRESS_", Progress.ToString (Strings.MyCultureInfo.NumberFormat));
				return (str);
			}
		}

		public DLManager(string listItemString)
		{
			// Stored before any list line is built, since DLMgrItem.ToString dereferences it.
			ListItemString = listItemString;
			DLMgrDB = new XmlDB<DLMgrItem>("DLMrgDB", Strings.Pathes.User);
			CurrentDl = new DLMgrItem ();

			InitializeComponent();
			FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("WebBrowser.xml", null);
			FormReader.SetDefaultButton(OKButton);
			FormReader.SetCancelButton(OKButton);
		}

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
			this.label1 = new System.Windows.Forms.Label();
			this.DLListBox = new System.Windows.Forms.ListBox();
			this.ResumeButton = new System.Windows.Forms.Button();
			this.DeleteButton = new System.Windows.Forms.Button();
			this.DeleteAllButton = new System.Windows.Forms.Button();
			this.OKButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(3, 11);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(45, 20);
			this.label1.Text = "File:";
			// 
			// DLListBox
			// 
			this.DLListBox.Location = new System.Drawing.Point(54, 11);
			this.DLListBox.Name = "DLListBox";
			this.DLListBox.Size = new System.Drawing.Size(204, 50);
			this.DLListBox.TabIndex = 1;
			// 
			// ResumeButton
			// 
			this.ResumeButton.Location = new System.Drawing.Point(54, 67);
			this.ResumeButton.Name = "ResumeButton";
			this.ResumeButton.Size = new System.Drawing.Size(204, 20);
			this.ResumeButton.TabIndex = 2;
			this.ResumeButton.Text = "Resume Selected Download";
			this.ResumeButton.Click += new System.EventHandler(this.ResumeButton_Click);
			// 
			// DeleteButton
			// 
			this.DeleteButton.Location = new System.Drawing.Point(54, 93);
			this.DeleteButton.Name = "DeleteButton";
			this.DeleteButton.Size = new System.Drawing.Size(204, 20);
			this.DeleteButton.TabIndex = 3;
			this.DeleteButton.Text = "Delete Selected Download";
			this.DeleteButton.Click += new System.EventHandler(this.DeleteButton_Click);
			// 
			// DeleteAllButton
			// 
			this.DeleteAllButton.Location = new System.Drawing.Point(54, 119);
			this.DeleteAllButton.Name = "DeleteAllButton";
			this.DeleteAllButton.Size = new System.Drawing.Size(204, 20);
			this.DeleteAllButton.TabIndex = 4;
			this.DeleteAllButton.Text = "Delete All Downloads";
			this.DeleteAllButton.Click += new System.EventHandler(this.DeleteAllButton_Click);
			// 
			// OKButton
			// 
			this.OKButton.Location = new System.Drawing.Point(104, 152);
			this.OKButton.Name = "OKButton";
			this.OKButton.Size = new System.Drawing.Size(94, 20);
			this.OKButton.TabIndex = 5;
			this.OKButton.Text = "OK";
			this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
			// 
			// DLManager
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(318, 175);
			this.ControlBox = false;
			this.Controls.Add(this.OKButton);
			this.Controls.Add(this.DeleteAllButton);
			this.Controls.Add(this.DeleteButton);
			this.Controls.Add(this.ResumeButton);
			this.Controls.Add(this.DLListBox);
			this.Controls.Add(this.label1);
			this.Name = "DLManager";
			this.Text = "Download Manager";
			this.ResumeLayout(false);

		}
		#endregion

		//-------------------------------------Methods------------------------------------------//
		public new void Show()
		{
			// Rebuilt from the database on every Show, so saved progress and deletions appear.
			DLListBox.Items.Clear();
			for (int idx = 0; idx < DLMgrDB.GetCount (); idx++)
			{
				DLMgrItem item = DLMgrDB.GetRecord (idx);
				if (item != null)
				{
					if (System.IO.File.Exists (item.File))
					{
						// Inserting at the front lists the records in reverse database order.
						DLListBox.Items.Insert (0, item);
					}
					else
					{
						// A record whose file no longer exists is removed, and idx is stepped back
						// so the same index is read again after the removal.
						DLMgrDB.Delete (item);
						idx--;
					}
				}
			}
			base.Show();
			// The buttons are enabled only when at least one record survived the pruning.
			SetButtons (DLMgrDB.GetCount () > 0);
			DLListBox.Focus ();
		}
		private void SetButtons (bool enabled)
		{
			ResumeButton.Enabled = enabled;
			DeleteButton.Enabled = enabled;
			DeleteAllButton.Enabled = enabled;
		}
		public new void Update (string url, string fn, double progress)
		{
			CurrentDl.Url = url;
			CurrentDl.File = fn;
			CurrentDl.Progress = progress;
		}
		public void OnStart ()
		{
			CurrentDl.Url = "";
			CurrentDl.File = "";
			CurrentDl.Progress = 0.0;
		}
		public void OnPause (bool show)
		{
			// The save happens only once Update has given CurrentDl a Url; after OnStart the empty
			// Url skips it.
			if (!string.IsNullOrEmpty (CurrentDl.Url))
			{
				DLMgrDB.Update (CurrentDl, true);
			}
			if (show)
			{
				this.Show ();
			}
		}
		public void OnCancel ()
		{
			RemoveCurrentDL ();
		}
		public void OnResumeCurrent ()
		{
			if (!string.IsNullOrEmpty (CurrentDl.Url) && (OnResume != null))
			{
				OnResume (CurrentDl.Url, CurrentDl.File);
			}
		}
		public void OnComplete ()
		{
			RemoveCurrentDL ();
		}
		/// <summary>
		/// Looks the record up by Url, so it removes the stored copy even though CurrentDl is a
		/// different object; nothing happens if it was never saved.
		/// </summary>
		private void RemoveCurrentDL ()
		{
			DLMgrItem item = DLMgrDB.GetRecord (CurrentDl.Url);
			if (item != null)
			{
				DLMgrDB.Delete (item);
			}
		}
		private void DeleteButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				DLMgrItem item = (DLMgrItem)DLListBox.SelectedItem;
				if (item != null)
				{
					// The record goes before the file, so it leaves the list even when the file
					// deletion throws; Show then refreshes the list.
					DLMgrDB.Delete (item);
					System.IO.File.Delete (item.File);
				}
			}
			catch (Exception)
			{
			}
			this.Show ();
		}
		private void DeleteAllButton_Click(object sender, System.EventArgs e)
		{
			// Always takes record 0 and deletes it, so the loop runs until the database reports no
			// records.
			while (DLMgrDB.GetCount () > 0)
			{
				DLMgrItem item = DLMgrDB.GetRecord (0);
				if (item != null)
				{
					try
					{
						DLMgrDB.Delete (item);
						System.IO.File.Delete (item.File);
					}
					catch (Exception)
					{
					}
				}
			}
			this.Show ();
		}
		private void ResumeButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				DLMgrItem item = (DLMgrItem)DLListBox.SelectedItem;
				if ((item != null) && (OnResume != null))
				{
					OnResume (item.Url, item.File);
					// Copied after the event is raised, so CurrentDl holds the chosen record even
					// if a handler called OnStart and cleared it.
					CurrentDl.Copy (item);
				}
			}
			catch (Exception)
			{
			}
			this.Hide ();
		}

		private void OKButton_Click(object sender, System.EventArgs e)
		{
			this.Hide ();
		}
	} //public class DLManager : System.Windows.Forms.Form
}//namespace ZendaVan
