// Stand-in plumbing of the viewers' helper services (pdfconvert.exe, ssconvert.exe; ssconvert links this
// file): the service side of IPCControl.IPC's two named queues and the service's window.
// - A queue is a named pipe this service creates; one message is a 4-byte little-endian length and the
//   UTF-8 XML element. The viewer reads viewerRxQueue and writes viewerTxQueue.
// - The window the viewer finds with coredll's FindWindow(NULL, title) is published for other processes as
//   a file named after the title in $CORE_WINDOWS_DIR (default /tmp/coredll-windows), holding "<pid> <hwnd>".
// - Device paths ("\Flashdisk\a.pdf") are mapped onto this machine's root.
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Text;

static class ServiceQueues
{
	static NamedPipeServerStream toViewer, fromViewer;

	/// <summary>Serves viewers one after another until handle returns false (the viewer's exit).</summary>
	public static void Run(string title, string viewerRxQueue, string viewerTxQueue, Func<string, bool> handle)
	{
		string dir = Environment.GetEnvironmentVariable("CORE_WINDOWS_DIR");
		if (string.IsNullOrEmpty(dir)) dir = "/tmp/coredll-windows";
		Directory.CreateDirectory(dir);
		string window = Path.Combine(dir, title.Replace('/', '_'));
		// One service: a second one started while the first still runs ends at once.
		if (Running(window)) return;
		toViewer = new NamedPipeServerStream(viewerRxQueue, PipeDirection.Out, 1);
		fromViewer = new NamedPipeServerStream(viewerTxQueue, PipeDirection.In, 1);
		int pid = Process.GetCurrentProcess().Id;
		File.WriteAllText(window, pid + " " + (0x7D000000 + pid) + "\n");
		try
		{
			bool running = true;
			while (running)
			{
				fromViewer.WaitForConnection();
				toViewer.WaitForConnection();
				string msg;
				while (running && (msg = Read(fromViewer)) != null)
				{
					try { running = handle(msg); }
					catch (Exception e) { Console.Error.WriteLine(e); Send("<error />"); }
				}
				// Gone for FindWindow at once, so a viewer shown again right away starts a new service.
				if (!running) Unpublish(window, pid);
				if (fromViewer.IsConnected) fromViewer.Disconnect();
				if (toViewer.IsConnected) toViewer.Disconnect();
			}
		}
		finally
		{
			Unpublish(window, pid);
		}
	}

	/// <summary>Removes the window's file while it is still this service's: a new service may already have
	/// published its own (the viewer starts one as soon as this one's is gone).</summary>
	static void Unpublish(string window, int pid)
	{
		try { if (File.ReadAllText(window).StartsWith(pid + " ")) File.Delete(window); }
		catch (IOException) { }
	}

	static bool Running(string window)
	{
		try
		{
			int pid = int.Parse(File.ReadAllText(window).Split(' ')[0]);
			return !Process.GetProcessById(pid).HasExited;
		}
		catch (Exception) { return false; }
	}

	public static void Send(string msg)
	{
		try
		{
			byte[] b = Encoding.UTF8.GetBytes(msg);
			toViewer.Write(BitConverter.GetBytes(b.Length), 0, 4);
			toViewer.Write(b, 0, b.Length);
			toViewer.Flush();
		}
		catch (IOException) { }
		catch (InvalidOperationException) { }
	}

	static string Read(Stream s)
	{
		byte[] len = new byte[4];
		if (!ReadAll(s, len)) return null;
		byte[] b = new byte[BitConverter.ToInt32(len, 0)];
		return ReadAll(s, b) ? Encoding.UTF8.GetString(b) : null;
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

	/// <summary>"\Flashdisk\a.pdf" -> "/Flashdisk/a.pdf" (the device's root is this machine's root).</summary>
	public static string LocalPath(string devicePath)
	{
		return Path.DirectorySeparatorChar == '/' ? devicePath.Replace('\\', '/') : devicePath;
	}
}
