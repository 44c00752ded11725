/*
 * Holds the raw direction number and message text that Filemailer passes to OnPITrail handlers.
 * Fields are set internally; properties are read-only.
 */
using System;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;

namespace nsoftware.BribeNex {
public class FilemailerPITrailEventArgs : EventArgs {

	internal int _Direction;
	public int Direction { get { return _Direction; } }

	internal String _Message;
	public String Message { get { return _Message; } }

	}

}
