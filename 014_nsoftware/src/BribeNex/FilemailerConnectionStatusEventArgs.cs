/*
 * Carries one connection-status report to Filemailer's OnConnectionStatus handlers. Filemailer
 * fills the internal fields before raising the event, and the public properties are read-only
 * views of them.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;

namespace nsoftware.BribeNex {
public class FilemailerConnectionStatusEventArgs : EventArgs {

	internal String _ConnectionEvent;
	public String ConnectionEvent { get { return _ConnectionEvent; } }

	internal int _StatusCode;
	public int StatusCode { get { return _StatusCode; } }

	internal String _Description;
	public String Description { get { return _Description; } }

	}

}
