/*
 * Holds the PDF viewer's message templates and settings, a loader that creates the viewer, a
 * reader and writer for internet shortcut files, and a reference-counted keep-awake helper.
 * Several messages carry placeholder tokens such as _TEXT_, _X_, __FILE__ and __PAGE__.
 * KeepAwake.On and Off work as a pair. The first On starts a background thread that resets the
 * auto power-off counter every three seconds, and the Off that brings the count to zero stops that
 * thread and waits for it to end.
 */
using System;
using System.IO;
using System.Drawing.Imaging;
using System.Text.RegularExpressions;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Threading;
using Pronto;
using DrasaNia;

namespace DrasaNia
{
	public class PDFViewer_Strings
	{
		public string FailedToStart = "Failed to start PDFConvert.exe";
		public string ProblemStarting = "Problem starting PDFConvert.exe";
		public string CopyProtectedMsg = "This file is copy protected";
		public string SaveSucceededMsg = "saved";
		public string SaveFailedMsg = "save failed";
		public string FoundMsg = "found _TEXT_";
		public string NotFoundMsg = "_TEXT_ not found";
		public string InvalidPageMsg = "Invalid page, this document has _X_ pages";
		public string FailedToOpenURIMsg = "Failed to open _X_";
		public string OutOfMemory = "Error: Out of memory";
		public string WriteError = "Error: Failed to write to file";
		public string LoadError = "Error: Could not load this file";
		public string UnsupportedContent = "Error: This file contains unsupported content";
		public string BadPassword = "Error: Password is incorrect";
		public string UnknownResult = "Unknown result";
		public string OnShowMsg = "__FILE__ open";
		public string CursorPositionMsg = "Page __PAGE__, line __LINE__, column __COL__";
		public string NoFindTextMsg = "type some text to find";
		public string AtTopOfDocMsg = "beginning of PDF";
		public string AtEndOfDocMsg = "end of PDF";
		public string MainWndFocusMsg = "PDF Viewer";
		public string PageNumberMsg = "Page __X__";
		public string HasBookmarksMsg = "This file has bookmarks";
		/// <summary>
		/// A single comma-separated string holding three reading-order option names.
		/// </summary>
		public string ReadingOrder = "default,newspaper,top-down";
		public string SearchingMsg = "searching for _TEXT_, please wait...";
		public string PWRequiredMsg = "A password is required";
	}

	public class PDFViewer_Settings
	{
		public bool ShowFormatting = true;

		public void Save()
		{
			FormReader.WriteUserData(this, "PDFViewer.xml", "");
		}
	}

	public class AppTest
	{
	};

	public class Loader
	{
		/// <summary>
		/// The viewer is constructed whenever localization editing is on; otherwise only when
		/// PDFViewer.xml exists under the path returned for index -1.
		/// </summary>
		public void load()
		{
			if (Config.EditLocalize)
				new PDFViewer();
			else
			{
				if (File.Exists(Strings.Pathes.Localize(-1) + "\\PDFViewer.xml"))
					new PDFViewer();
			}
		}
	}

	class UrlFile
	{
		private const string UrlMark = "URL=";
		private const string InetShortcut = "[InternetShortcut]";

		string Filename;

		public UrlFile(string filename)
		{ Filename = Regex.Replace(filename, "[?:/*\"<>|]", ""); }

		public string GetUrl()
		{
			String line, url = null;

			try
			{
				StreamReader sr = new StreamReader(Filename);
				// Returns the text after the first line that starts with "URL=". Returns null if
				// no line matches or if reading throws.
				while ((line = sr.ReadLine()) != null)
				{
					if (line.StartsWith(UrlMark, StringComparison.Ordinal))
					{
						url = line.Substring(UrlMark.Length);
						break;
					}
				}
				sr.Close();
			}
			catch (Exception)
			{ return null; }

			return url;
		}

		public bool PutUrl(string url)
		{
			try
			{
				// Overwrites the file with the section header line and then the URL line, with no
				// newline after the URL.
				StreamWriter sw = new StreamWriter(Filename);
				sw.WriteLine(InetShortcut);
				sw.Write(UrlMark);
				sw.Write(url);
				sw.Close();
			}
			catch (Exception)
			{ return false; }
			return true;
		}
	}

	public class KeepAwake
	{
		AppManager AppManager;
		Int32 Count;
		Thread KeepAwakeThread;
		AutoResetEvent DoneEvent;

		public KeepAwake(AppManager appManager)
		{
			AppManager = appManager;
			DoneEvent = new AutoResetEvent(false);
		}

		private void Run()
		{
			// WaitOne returns false after a 3000 ms timeout, so the counter is reset every three
			// seconds until DoneEvent is set.
			while (!DoneEvent.WaitOne(3000, false))
			{
				if (AppManager != null)
					AppManager.AutoPowerOff_ResetCounter();
			}
		}

		public void On()
		{
			// Count records nested On calls, so only the first call starts a thread.
			if (Count == 0 && KeepAwakeThread == null)
			{
				// Create and start a thread that will repeatdly wake up app manager
				KeepAwakeThread = new Thread(Run);
				KeepAwakeThread.Start();
			}
			Count++;
		}

		public void Off()
		{
			Count--;
			// The Set is consumed by the thread's WaitOne, which leaves the auto-reset event clear
			// for the next start. Join blocks the caller until the thread exits. Extra Off calls
			// that push Count below zero are clamped back to zero.
			if (Count <= 0)
			{
				// Last one signalled
				// Send stop message
				if (DoneEvent != null && KeepAwakeThread != null)
					DoneEvent.Set();
				// Wait for the thread to finish
				if (KeepAwakeThread != null)
				{
					KeepAwakeThread.Join();
					KeepAwakeThread = null;
				}

				// insure in sync
				Count = 0;
			}
		}
	}
}
