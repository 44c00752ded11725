using System;
using System.Data;
using System.Windows.Forms;

namespace ZendaVan
{
	public class History : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItemHistory;

		private Pronto.FormReader formReader;
		private WebBrowser ownerWebBrowser;

		protected override void Dispose( bool disposing )
			{
			if( disposing && ( components != null ) )
				{
				components.Dispose();
				}
			base.Dispose( disposing );
			}

		private void InitializeComponent()
			{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItemHistory = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();

			this.mainMenu1.MenuItems.Add( menuItemHistory );
			this.menuItemHistory.Text = "History Menu";
			this.AutoScaleDimensions = new System.Drawing.SizeF( 96f, 96f );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size( 318, 175 );
			this.Menu = this.mainMenu1;
			this.Name = "History";
			this.Text = "History";
			this.ResumeLayout( false );
			}

		// History MI subclass to hold the associated URL
		private class HistoryMI : MenuItem
		{
			public string Url = "";
		}

		public History( WebBrowser browser, DataSet historyDataSet, bool displayDomains )
			{
			ownerWebBrowser = browser;

			// create the menu
			InitializeComponent();

			// load the history
			LoadHistory( historyDataSet, displayDomains );

			// The reader is created after the menu is filled, so it sees the finished history
			// items.
			formReader = new Pronto.FormReader( this, false );
			formReader.ON_MenuItemChanged += new Pronto.FormReader.ON_MenuItemChangedEventHandler( formReader_ON_MenuItemChanged );
			formReader.ON_MenuClosed += new Pronto.FormReader.ON_MenuClosedEventHandler( formReader_ON_MenuClosed );
			// The reader is active only once the form is; where that comes after Show returns, the menu opens then.
			Activated += delegate { formReader.OpenMenu(); };
			}

		private void formReader_ON_MenuItemChanged( MenuItem mi )
			{
			if( mi == null )
				return;
			Pronto.FormReader.Menu_AllowJumpByCharInput( true );
			}

		private void formReader_ON_MenuClosed( bool manually )
			{
			// Only a menu the user closes disposes the form; a click disposes it in mi_Click
			// instead.
			if( manually )
				Dispose();
			}

		public new void Show()
			{
			base.Show();
			formReader.OpenMenu();
			}

		// Load the history database into the menu
		private void LoadHistory( DataSet historyDataSet, bool displayDomains )
			{
			if( historyDataSet == null )
				return;

			DataTableReader dr = historyDataSet.CreateDataReader();
			if( dr == null ) return;

			string currentDomain = "";
			string currentUrl = "";
			MenuItem domainMI = null;

			// Rows must arrive ordered by domain and then URL; a domain or URL is only compared
			// with the previous row, so unsorted rows repeat menus.
			while( dr.Read() )
				{
				// If were displaying domains and the current row is a new domain
				// then create a new domain menu (in the root)
				if( (displayDomains == true) && (currentDomain != dr[HistoryDB.FieldDomain].ToString()) )
					{
					domainMI = new MenuItem();
					domainMI.Text = dr[HistoryDB.FieldDomain].ToString();
					menuItemHistory.MenuItems.Add( domainMI );
					}

				// if the current url is new...
				if( currentUrl != dr[HistoryDB.FieldURL].ToString() )
					{
					// create a new menu and add it to the domain menu (if exists)
					HistoryMI mi = new HistoryMI();
					mi.Text = dr[HistoryDB.FieldTitle].ToString();
					mi.Url = dr[HistoryDB.FieldURL].ToString();
					mi.Click += new EventHandler( mi_Click );
					// With domains off, domainMI stays null and every page goes straight into the
					// root history menu.
					if( domainMI != null )
						domainMI.MenuItems.Add( mi );
					else
						menuItemHistory.MenuItems.Add( mi );
					}

				currentDomain = dr[HistoryDB.FieldDomain].ToString();
				currentUrl = dr[HistoryDB.FieldURL].ToString();
				}

			dr.Close();
			// The caller's data set is disposed here, so it must not be used after the form is
			// built.
			historyDataSet.Dispose();
			}

		// goto the select menu
		void mi_Click( object sender, EventArgs e )
			{
			// goto the URL
			ownerWebBrowser.SuppressActivateMsg = true;
			// Only HistoryMI items have this handler, so the cast holds.
			HistoryMI mi = (HistoryMI)sender;
			ownerWebBrowser.Navigate( mi.Url, false );
			// The form is disposed after navigation has been started, not after the page loads.
			Dispose();
			}

		}
	}
