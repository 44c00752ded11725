// IPCControl.IPC: the program's own control (IPCControl.dll on the device) that joins a viewer form to
// its helper service (pdfconvert.exe, ssconvert.exe, the web browser service).
// - Connect opens the service's two named queues: the control reads rxQueue and writes txQueue. A queue is
//   a named pipe that the service creates; one message is a 4-byte little-endian length and the UTF-8 XML.
//   Messages from the service are handed to the caller's RxedMsg on the control's thread.
// - Text takes one XML element, which the control presents: display (the text the braille display
//   shows), cursor pos="n" (the braille cursor in it), speak (optionally with a sys or def child: system or
//   reading voice), read, word and character (spoken), block_* and deleted (marking, spoken), read_start
//   and read_stop (continuous reading: asked of the service, speech stopped). Other elements are ignored.
// - SetHasControls(true) (the web browser): the keys the control gets are sent on to the service; the Return key always goes on (a link at the cursor).
using System;
using System.IO;
using System.IO.Pipes;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Pronto;

namespace IPCControl
{
	public class IPC : UserControl
	{
		public delegate void RxedMsg(string msg);

		NamedPipeClientStream rxPipe, txPipe;
		readonly object sendLock = new object();
		RxedMsg rxedMsg;
		Thread reader;
		string text = "";
		readonly Braille.clsBrlOutIfc brl = new Braille.clsBrlOutIfc();

		/// <summary>Opens the service's queues (hWnd, the service's window, is only found, not used); false when they cannot be opened.</summary>
		public bool Connect(string rxQueue, string txQueue, IntPtr hWnd, RxedMsg rxedMsg)
		{
			Disconnect();
			if (!IsHandleCreated) CreateHandle();
			try
			{
				txPipe = new NamedPipeClientStream(".", txQueue, PipeDirection.Out);
				txPipe.Connect(2000);
				rxPipe = new NamedPipeClientStream(".", rxQueue, PipeDirection.In);
				rxPipe.Connect(2000);
			}
			catch (Exception)
			{
				Disconnect();
				return false;
			}
			this.rxedMsg = rxedMsg;
			NamedPipeClientStream pipe = rxPipe;
			reader = new Thread(() => Read(pipe)) { IsBackground = true, Name = "IPC " + rxQueue };
			reader.Start();
			return true;
		}

		public void Disconnect()
		{
			lock (sendLock)
			{
				if (txPipe != null) txPipe.Dispose();
				if (rxPipe != null) rxPipe.Dispose();
				txPipe = rxPipe = null;
			}
		}

		/// <summary>Tells the control that what it shows holds controls of its own (the web browser's pages: links, form
		/// fields); the keys it gets then go on to the service as &lt;key code="n" /&gt; (n: the virtual key code).</summary>
		public void SetHasControls(bool hasControls) { this.hasControls = hasControls; }
		bool hasControls;

		protected override bool IsInputKey(Keys keyData) { return hasControls || base.IsInputKey(keyData); }

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			if ((hasControls || e.KeyCode == Keys.Return) && !e.Handled) Send("<key code=\"" + (int)e.KeyCode + "\" />");
		}

		/// <summary>Sends one message to the service; nothing happens while not connected.</summary>
		public void Send(string msg)
		{
			lock (sendLock)
			{
				if (txPipe == null || msg == null) return;
				try
				{
					byte[] b = Encoding.UTF8.GetBytes(msg);
					txPipe.Write(BitConverter.GetBytes(b.Length), 0, 4);
					txPipe.Write(b, 0, b.Length);
					txPipe.Flush();
				}
				catch (IOException) { }
				catch (ObjectDisposedException) { }
			}
		}

		void Read(Stream pipe)
		{
			try
			{
				byte[] len = new byte[4];
				while (ReadAll(pipe, len))
				{
					byte[] b = new byte[BitConverter.ToInt32(len, 0)];
					if (!ReadAll(pipe, b)) break;
					string msg = Encoding.UTF8.GetString(b);
					RxedMsg cb = rxedMsg;
					if (cb != null && IsHandleCreated) BeginInvoke(cb, msg);
				}
			}
			catch (Exception) { }
		}

		static bool ReadAll(Stream s, byte[] b)
		{
			int n = 0;
			while (n < b.Length)
			{
				int r = s.Read(b, n, b.Length - n);
				if (r <= 0) return false;
				n += r;
			}
			return true;
		}

		/// <summary>The text the control presents; set it to an XML element (see the top of the file).</summary>
		public override string Text
		{
			get { return text; }
			set
			{
				if (string.IsNullOrEmpty(value)) return;
				XmlElement e;
				try
				{
					XmlDocument d = new XmlDocument();
					d.PreserveWhitespace = true;
					d.LoadXml(value);
					e = d.DocumentElement;
				}
				catch (XmlException) { return; }
				Present(e);
			}
		}

		void Present(XmlElement e)
		{
			string s = e.InnerText;
			switch (e.Name)
			{
				case "display":
					text = s;
					brl.brl_cursor = Math.Min(brl.brl_cursor, s.Length);
					ShowBraille();
					OnTextChanged(EventArgs.Empty);
					break;
				case "cursor":
					int pos;
					if (int.TryParse(e.GetAttribute("pos"), out pos))
						brl.brl_cursor = Math.Max(0, Math.Min(pos, text.Length));
					brl.cursor_visible = true;
					ShowBraille();
					break;
				case "speak":
					if (e["sys"] != null) Audio.SpeakerSystem.speak(e["sys"].InnerText, null, false);
					else if (e["def"] != null) Audio.SpeakerContent.speak(e["def"].InnerText, null, false);
					else Audio.SpeakerSystem.speak(s, null, false);
					break;
				case "read":
				case "word":
					Audio.SpeakerContent.speak(s, null, false);
					break;
				case "character":
					if (s.Length == 1) Audio.SpeakerContent.spell_char(s[0], 1);
					else Audio.SpeakerContent.speak(s, null, false);
					break;
				case "read_start":
					Send("<read_start />");
					break;
				case "read_stop":
					Audio.ShutUp();
					Send("<read_stop />");
					break;
				case "block_copied":
					Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockCopied, null, false);
					break;
				case "block_inserted":
					Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockInserted, null, false);
					break;
				case "deleted":
					Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_BlockDeleted, null, false);
					break;
				case "block_hilite":
				case "block_hilite_marked":
					Audio.SpeakerSystem.speak(s.Length > 0 ? Strings.RichtextboxControl.Sp_Text_X_Marked.Replace("_X_", s) : Strings.RichtextboxControl.Sp_BlockMarked, null, false);
					break;
				case "block_hilite_char":
					Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_CharMarked, null, false);
					break;
				case "block_cleared":
				case "block_hilite_unmarked":
					Audio.SpeakerSystem.speak(Strings.RichtextboxControl.Sp_UnMarked, null, false);
					break;
			}
		}

		/// <summary>Only while the control's form is shown: a hidden viewer leaves the display to the others.</summary>
		void ShowBraille()
		{
			Form f = FindForm();
			if (f == null || !f.Visible) return;
			brl.simple_text = text;
			brl.updateBrl();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) Disconnect();
			base.Dispose(disposing);
		}
	}
}
