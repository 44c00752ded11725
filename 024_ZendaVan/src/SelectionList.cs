using System;
using System.Windows.Forms;
using System.Xml;

namespace ZendaVan
{
	public class SelectionList : System.Windows.Forms.Form
		{
		private bool			IsMulti;

		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.Label SelectLabel;
		private Pronto.Controls.ListBox SelectListBox;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelButton;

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
			this.SelectLabel = new System.Windows.Forms.Label();
			this.SelectListBox = new Pronto.Controls.ListBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();

			// 
			// SelectLabel
			// 
			this.SelectLabel.Location = new System.Drawing.Point( 3, 0 );
			this.SelectLabel.Name = "SelectLabel";
			this.SelectLabel.Size = new System.Drawing.Size( 100, 20 );
			this.SelectLabel.Text = "Label:";
			// 
			// SelectListBox
			// 
			this.SelectListBox.Location = new System.Drawing.Point( 109, 0 );
			this.SelectListBox.Name = "SelectListBox";
			this.SelectListBox.Size = new System.Drawing.Size( 139, 18 );
			this.SelectListBox.TabIndex = 1;
			this.SelectListBox.UseReadingVoiceForContent = true;
			this.SelectListBox.UseReadingVoiceForLabel = true;

			// 
			// OkButton
			// 
			this.OkButton.Location = new System.Drawing.Point( 3, 150 );
			this.OkButton.Name = "OkButton";
			this.OkButton.Size = new System.Drawing.Size( 72, 20 );
			this.OkButton.TabIndex = 2;
			this.OkButton.Text = "OK";
			this.OkButton.Click += new EventHandler( OkButton_Click );

			// 
			// CancelButton
			// 
			this.CancelButton.Location = new System.Drawing.Point( 176, 150 );
			this.CancelButton.Name = "CancelButton";
			this.CancelButton.Size = new System.Drawing.Size( 72, 20 );
			this.CancelButton.TabIndex = 3;
			this.CancelButton.Text = "Cancel";
			this.CancelButton.Click += new EventHandler( CancelButton_Click );

			this.AutoScaleDimensions = new System.Drawing.SizeF( 96F, 96F );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size( 251, 173 );
			this.Controls.Add( CancelButton );
			this.Controls.Add( OkButton );
			this.Controls.Add( SelectListBox );
			this.Controls.Add( SelectLabel );
			this.Name = "SelectionList";
			this.Text = "SelectionList";
			this.ResumeLayout( false );
		}

		public SelectionList( WebBrowser owner, string selectionXml )
			{
			ownerWebBrowser = owner;

			// Create the select list
			InitializeComponent();

			// Create our XML document
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.LoadXml( selectionXml );

			XmlNode myNode = doc.FirstChild;					// Root node

			// Get root attributes
			XmlElement myElement = (XmlElement)myNode;
			// Only the exact text "true" turns on multiple selection; any other value gives a
			// single list.
			IsMulti = ( myElement.GetAttribute( "multi" ) == "true" );

			// Hide the single select box if in multiplane
			if( IsMulti == true )
				{
				this.SelectListBox.Hide();
				this.SelectLabel.Hide();
				}

			// Set location
			int controlX = SelectLabel.Location.X;
			int controlY = SelectLabel.Location.Y + 20;
			int tabIndex = 0;
			string selectionLabel = "";

			// Process the Document
			myNode = myNode.FirstChild;						// First child

			while( myNode != null )
				{
				switch( myNode.Name )
					{
					case "label":							// selection box label
						selectionLabel = myNode.InnerText;
						break;

					case "option":							// Selection options

						// Get attributes (if any)
						XmlElement element = (XmlElement)myNode;
						bool bSelected = ( element.GetAttribute( "selected" ) == "true" );

						// Add the process content
						if( IsMulti == true )				// Multiplane: add check box to the form
							{
							CheckBox cb = new CheckBox();
							cb.Location = new System.Drawing.Point( controlX, controlY );
							cb.Size = new System.Drawing.Size( 200, 20 );
							// Check boxes take tab stops from 1 upward in option order, and the
							// buttons come after them.
							cb.TabIndex = tabIndex + 1;
							controlY += 20;					// Space out
							cb.Text = myNode.InnerText;
							cb.Checked = bSelected;
							this.Controls.Add( cb );
							tabIndex++;
							}
						else								// Single plane: add option to list
							{
							// If several options say selected, the last one read is the one kept.
							int i = SelectListBox.Items.Add( myNode.InnerText );
							if( bSelected == true )		// If selected then set as the index
								SelectListBox.SelectedIndex = i;
							}

						break;
					}

				myNode = myNode.NextSibling;
				}

			// Increase the tab count a little for the OK and Cancel buttons
			if( IsMulti == true )
				{
				// The buttons follow the last check box, e.g. three options give OK 4 and Cancel
				// 5.
				this.OkButton.TabIndex = ( tabIndex += 1 );
				this.CancelButton.TabIndex = ( tabIndex += 1 );
				}

			// Load localisations
			formReader = new Pronto.FormReader( this, false );
			formReader.LocalizeControls( "WebBrowser.xml", null );

			// These handle the speech
			formReader.SetDefaultButton( this.OkButton );
			formReader.SetCancelButton( this.CancelButton );

			// Post speech and braille for the title on form load
			// which also activates the form
			Pronto.FormReader.clsLocData locData = formReader[ SelectListBox ];
			locData.braille = selectionLabel;
			locData.speech = selectionLabel;
			}

		// generate the reply and exit
		private void OkButton_Click( object sender, EventArgs e )
			{
			// Create the XML document
			XmlDocument xDoc = new XmlDocument();
			XmlElement xDocElement = xDoc.CreateElement( "set_select" );

			if( IsMulti == true )							// Multi Selection
				{
				int cbIndex = 0;
				// Check boxes are numbered in the order Controls holds them, and that numbering is
				// sent back as each item index.
				foreach( Control c in this.Controls )
					{
					if( c.GetType().Name == "CheckBox" )
						{
						CheckBox cb = (CheckBox)c;
						if( cb.Checked == true )
							{
							// Add Child for item
							XmlElement child = xDoc.CreateElement( "item" );
							XmlText text = xDoc.CreateTextNode( cbIndex.ToString() );
							child.AppendChild( text );
							xDocElement.AppendChild( child );
							}
						cbIndex++;
						}
					}

				}
			else											// Single Selection
				{
				// Create Child for item
				XmlElement child = xDoc.CreateElement( "item" );
				// With nothing selected this sends -1.
				XmlText text = xDoc.CreateTextNode( SelectListBox.SelectedIndex.ToString() );
				child.AppendChild( text );
				xDocElement.AppendChild( child );
				}

			ownerWebBrowser.SendCtrlData( xDocElement );
			Dispose();
			}

		// Terminate command
		private void CancelButton_Click( object sender, EventArgs e )
			{
			XmlDocument xDoc = new XmlDocument();
			// Cancel still answers the browser, with a current_word element and no items.
			XmlElement xDocElement = xDoc.CreateElement( "current_word" );
			ownerWebBrowser.SendCtrlData( xDocElement );
			Dispose();
			}


		}
	}
