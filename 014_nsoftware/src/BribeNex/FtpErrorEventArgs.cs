/*
 * Holds an error code and description for FTP error handlers. The internal fields are set within
 * this assembly, and handlers only read them.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;

namespace nsoftware.BribeNex {
public class FtpErrorEventArgs : EventArgs {

	internal int _ErrorCode;
	public int ErrorCode { get { return _ErrorCode; } }

	internal String _Description;
	public String Description { get { return _Description; } }

	}

}
