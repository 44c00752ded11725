/*
 * Builds a nested menu from the bookmark elements under an XML node and shows it as a popup form
 * over a PDFViewer. LoadBookmarks runs once in the constructor, and AddBookmark recurses through
 * the sibling list on a shared node cursor passed by ref. Show and form activation both open the
 * menu through a FormReader. Choosing an item with a page sends the viewer to that page and
 * position and hides the form, and a manual close of the menu also hides it.
 */
using System;
using System.Xml;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Pronto;

namespace DrasaNia
{
	public class Bookmarks : System.Windows.Forms.Form
	{
        private System.ComponentModel.IContainer components;
        private MainMenu mainMenu1;
        private MenuItem menuItemBookmarks;
        private FormReader FormReader;
        private PDFViewer Viewer;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if( disposing && (components != null) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }


        #region InitializeComponent
        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.menuItemBookmarks = new System.Windows.Forms.MenuItem();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.menuItemBookmarks);
            // 
            // menuItemBookmarks
            // 
            this.menuItemBookmarks.Text = "Bookmarks";
            // 
            // Bookmarks
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(318, 175);
            this.ControlBox = false;
            this.MaximizeBox = false;
            this.Menu = this.mainMenu1;
            this.MinimizeBox = false;
            this.Name = "Bookmarks";
            this.Text = "Bookmarks";
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// The viewer may be null; bookmarkMi_Click then skips the jump and only hides the form.
        /// </summary>
        public Bookmarks(PDFViewer viewer, XmlNode n)
        {
            this.Viewer = viewer;

            InitializeComponent();

            LoadBookmarks(n);

            FormReader = new FormReader(this, false);
            FormReader.ON_MenuClosed += new FormReader.ON_MenuClosedEventHandler(FormReader_ON_MenuClosed);
            // The reader is active only once the form is; where that comes after Show returns, the menu opens then.
            Activated += delegate { FormReader.OpenMenu(); };
        }

        void FormReader_ON_MenuClosed(bool manually)
        {
            if (manually)
                this.Hide();
        }

        public new void Show()
        {
            base.Show();
            FormReader.OpenMenu();
        }

        private void LoadBookmarks(XmlNode n)
        {
            // Only the children of n are read, and the top call starts at level -1, so any
            // bookmark level of 0 or more lands under the root item.
            n = n.FirstChild;
            if (n != null)
                AddBookmark(ref n, menuItemBookmarks, -1);
        }

        /// <summary>
        /// Walks siblings from n, adding each bookmark deeper than level under parentMi, and
        /// returns with n on the first bookmark that is not deeper, for the caller to place. For
        /// bookmarks A, B, C, D with levels 0, 1, 1, 0, the root gets submenu A holding A, B and C,
        /// then D. Each bookmark element needs level, page, x and y attributes that Convert can
        /// parse.
        /// </summary>
        private void AddBookmark(ref XmlNode n, MenuItem parentMi, int level)
        {

            int l = level;
            while (n != null)
            {
                if (n.Name == "bookmark")
                {
                    // Get the level property
                    XmlElement bm = (XmlElement)n;
                    l = Convert.ToInt32(bm.GetAttribute("level"));
                    // If the level is the same or less then this is not a child
                    if (l <= level)
                        break;

                    // If the next bookmark has a deeper level, then add the current as submenu
                    bool addSubmenu = false;
                    // Only the next sibling is checked, so a bookmark becomes a submenu when the
                    // very next node is deeper than it.
                    if (n.NextSibling != null)
                    {
                        XmlElement next = (XmlElement)n.NextSibling;
                        int nextLevel = Convert.ToInt32(next.GetAttribute("level"));
                        addSubmenu = nextLevel > l;
                    }
                    if (addSubmenu) 
                    {
                        MenuItem mi = new MenuItem();
                        mi.Text = n.InnerText;
                        parentMi.MenuItems.Add(mi);

                        // The submenu entry has no click handler of its own, so a copy of the
                        // bookmark is put first inside it to make its page reachable; with a
                        // negative page no copy is added.
                        BookmarkMI bmi = new BookmarkMI();
                        bmi.Text = n.InnerText;
                        bmi.Page = Convert.ToInt32(bm.GetAttribute("page"));
                        bmi.X = Convert.ToDouble(bm.GetAttribute("x"));
                        bmi.Y = Convert.ToDouble(bm.GetAttribute("y"));
                        if (bmi.Page >= 0)
                        {
                            bmi.Click += new EventHandler(bookmarkMi_Click);
                            mi.MenuItems.Add(bmi);
                        }

                        n = n.NextSibling;
                        AddBookmark(ref n, mi, l);
                    }
                    else
                    {
                        // This one is not a parent, so add it as a menu item
                        BookmarkMI bmi = new BookmarkMI();
                        bmi.Text = n.InnerText;
                        bmi.Page = Convert.ToInt32(bm.GetAttribute("page"));
                        bmi.X = Convert.ToDouble(bm.GetAttribute("x"));
                        bmi.Y = Convert.ToDouble(bm.GetAttribute("y"));
                        if (bmi.Page >= 0)
                        {
                            bmi.Click += new EventHandler(bookmarkMi_Click);
                        }

                        parentMi.MenuItems.Add(bmi);

                        n = n.NextSibling;
                        // The next node is at most as deep as l here, so this call normally
                        // returns at once, leaving n on that node for this loop.
                        AddBookmark(ref n, bmi, l);
                    }
                }
                else
                    n = n.NextSibling;
            }        
        }

        /// <summary>
        /// Only items whose page is 0 or more carry this handler, so Page here is never negative.
        /// </summary>
        void bookmarkMi_Click(object sender, EventArgs e)
        {
            BookmarkMI bmi = (BookmarkMI)sender;
            if (Viewer != null)
            {
                Viewer.SuppressActivateMsg = true;
                Viewer.Goto(bmi.Page, bmi.X, bmi.Y);
            }
            this.Hide();
        }

        class BookmarkMI : MenuItem
        {
            public double X = 0;
            public double Y = 0;
            public int Page = -1;
        }    
	}
}
