/*
 * Holds one directory-listing entry: the raw entry text, plus its name, directory flag, size and
 * time as separate values. The internal fields are set within this assembly, and handlers read
 * them through getter-only properties.
 */
using System;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;

namespace nsoftware.BribeNex {
public class FtpDirListEventArgs : EventArgs {

	internal String _DirEntry;
	public String DirEntry { get { return _DirEntry; } }

	internal String _FileName;
	public String FileName { get { return _FileName; } }

	internal bool _IsDir;
	public bool IsDir { get { return _IsDir; } }

	internal long _FileSize;
	public long FileSize { get { return _FileSize; } }

	internal String _FileTime;
	public String FileTime { get { return _FileTime; } }

}

}
