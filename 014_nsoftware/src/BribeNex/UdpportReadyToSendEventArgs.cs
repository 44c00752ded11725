/*
 * Event arguments with no members, so a ready-to-send handler receives no values.
 */
namespace nsoftware.BribeNex {
using System;
using System.Security.Permissions;

public class UdpportReadyToSendEventArgs : System.EventArgs
{
//base constructor
public UdpportReadyToSendEventArgs() { }
}

}
