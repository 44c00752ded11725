/*
 * Builds a menu from a folder tree of .url files and sends the owning browser to the entry the
 * user picks. The constructor walks the tree once through LoadFavorites into the single top-level
 * menu item. It then hands the form to a Pronto.FormReader, which opens the menu from Show or from
 * the form's Activated event. Picking an entry reads its address through UrlFile, navigates and
 * disposes the form, and closing the menu manually disposes it too, so each instance serves a
 * single pick.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.IO;

namespace ZendaVan
{
  public class Favorites : Form
  {
    private Pronto.FormReader FormReader;
    private WebBrowser OwnerWebBrowser;

    /// <summary>
    /// True only when the tree holds at least one .url file at some depth; read through
    /// HasFavorites.
    /// </summary>
    private bool LoadSucceeded;

    private System.ComponentModel.IContainer components = null;
    private System.Windows.Forms.MainMenu mainMenu1;
    private System.Windows.Forms.MenuItem menuItemFavorites;

    public Favorites(WebBrowser browser, string path)
    {
      this.OwnerWebBrowser = browser;
      InitializeComponent();

      // read dir structure
      LoadSucceeded = this.LoadFavorites(path, menuItemFavorites);

      FormReader = new Pronto.FormReader(this, false);
      FormReader.ON_MenuItemChanged += new Pronto.FormReader.ON_MenuItemChangedEventHandler(FormReader_ON_MenuItemChanged);
      FormReader.ON_MenuClosed += new Pronto.FormReader.ON_MenuClosedEventHandler(FormReader_ON_MenuClosed);
      // The reader is active only once the form is; where that comes after Show returns, the menu opens then.
      Activated += delegate { FormReader.OpenMenu(); };
    }

    /// <summary>
    /// A null item is ignored; any real item switches on jump-by-character input for the menu.
    /// </summary>
    private void FormReader_ON_MenuItemChanged(MenuItem mi)
    {
      if (mi == null)
        return;
      Pronto.FormReader.Menu_AllowJumpByCharInput(true);
    }

    public bool HasFavorites()
    {
      return LoadSucceeded;
    }

    /// <summary>
    /// Hides the base Show so the menu opens right away where the form is already active; else, and
    /// for a call through a Form reference, the form's Activated opens it.
    /// </summary>
    public new void Show()
    {
      base.Show();
      FormReader.OpenMenu();
    }

    /// <summary>
    /// Recursive: fills parentMi with submenus for subfolders first, then entries for .url files,
    /// each group sorted by name, and returns whether anything was added. A subfolder whose whole
    /// subtree has no .url file is never added, and its item is disposed. For a tree a/x.url, b/
    /// (empty), y.url the result is submenu a holding x, then y, with b dropped.
    /// </summary>
    bool LoadFavorites(string path, MenuItem parentMi)
    {
      bool anythingFound = false;

      DirectoryInfo dirInfo = new DirectoryInfo(path);

      // first read subdirs
      System.Collections.IComparer dirComparer = new DirectoryComparer();
      DirectoryInfo[] subdirInfos = dirInfo.GetDirectories();
      Array.Sort(subdirInfos, dirComparer);
      foreach (DirectoryInfo subdirInfo in subdirInfos)
      {
        MenuItem mi = new MenuItem();
        mi.Text = subdirInfo.Name;
        bool subdirFound = this.LoadFavorites(subdirInfo.FullName, mi);
        if (subdirFound)
        {
          anythingFound = true;
        }
        if (subdirFound)
        {
          parentMi.MenuItems.Add(mi);
        }
        else
        {
          mi.Dispose();
        }
      }

      // now read urls
      System.Collections.IComparer fileComparer = new FileComparer();
      FileInfo[] fileInfos = dirInfo.GetFiles();
      Array.Sort(fileInfos, fileComparer);
      foreach (FileInfo fileInfo in fileInfos)
      {
        // The extension is lowercased, so X.URL counts too; every other file is skipped.
        if (Path.GetExtension(fileInfo.FullName).ToLower() == ".url")
        {
          FavMI mi = new FavMI();
          mi.Text = Path.GetFileNameWithoutExtension(fileInfo.FullName);
          // As a device path (backslashes): UrlFile strips '/' from names.
          mi.Filename = fileInfo.FullName.Replace(Path.DirectorySeparatorChar, '\\');
          mi.Click += new System.EventHandler(this.mi_Click);
          parentMi.MenuItems.Add(mi);
          anythingFound = true;
        }
      }

      return anythingFound;
    }

    private class DirectoryComparer : System.Collections.IComparer
    {
      int System.Collections.IComparer.Compare(object x, object y)
      {
        return String.Compare(((DirectoryInfo)x).Name, ((DirectoryInfo)y).Name);
      }
    }

    /// <summary>
    /// Orders files by name without extension, which is the text shown in the menu.
    /// </summary>
    private class FileComparer : System.Collections.IComparer
    {
      int System.Collections.IComparer.Compare(object x, object y)
      {
        string filex = Path.GetFileNameWithoutExtension(((FileInfo)x).FullName);
        string filey = Path.GetFileNameWithoutExtension(((FileInfo)y).FullName);
        return String.Compare(filex, filey);
      }
    }

    class FavMI : MenuItem
    {
      public string Filename = "";
    }

    private void mi_Click(object sender, EventArgs e)
    {
      FavMI mi = (FavMI)sender;
      string filename = mi.Filename;
      UrlFile urlFile = new UrlFile(filename);
      string url = urlFile.GetUrl();
      if (url != null)
      {
        OwnerWebBrowser.SuppressActivateMsg = true;
        OwnerWebBrowser.Navigate(url, false);
      }
      // The form is disposed even when UrlFile yields no address, so a failed pick still closes
      // the favorites.
      this.Dispose();
    }

    /// <summary>
    /// Only a manual close disposes the form; with manually false it stays alive.
    /// </summary>
    private void FormReader_ON_MenuClosed(bool manually)
    {
      if (manually)
      {
        this.Dispose();
      }
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.mainMenu1 = new System.Windows.Forms.MainMenu();
      this.menuItemFavorites = new System.Windows.Forms.MenuItem();
      this.SuspendLayout();
      this.mainMenu1.MenuItems.Add(this.menuItemFavorites);
      this.menuItemFavorites.Text = "Favorites Menu";
      this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
      this.AutoScroll = true;
      this.ClientSize = new System.Drawing.Size(318, 175);
      this.Menu = this.mainMenu1;
      this.Name = "Favorites";
      this.Text = "Favorites";
      this.ResumeLayout(false);
    }
  }
}
