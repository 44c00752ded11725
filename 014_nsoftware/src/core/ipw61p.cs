using System;
using System.Net;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.core {
internal class ipw61p : ipw61r {
	/// <summary> Facility names.</summary>
	private nsoftware.core.j2cs.ipw61s[] facilityNames=new ipw61s[] { ipw61s.e("Kernel"),ipw61s.e("User-level"),ipw61s.e("Mail System"),ipw61s.e("System Daemons"),ipw61s.e("Security/authorization"),ipw61s.e("Internal"),ipw61s.e("Line Printer Subsystem"),ipw61s.e("Network News Subsystem"),ipw61s.e("UUCP Subsystem"),ipw61s.e("Clock Daemon"),ipw61s.e("Security/Authorization"),ipw61s.e("FTP"),ipw61s.e("NTP Subsystem"),ipw61s.e("Log Audit"),ipw61s.e("Log Alert"),ipw61s.e("Clock Daemon"),ipw61s.e("Local Use 0"),ipw61s.e("Local Use 1"),ipw61s.e("Local Use 2"),ipw61s.e("Local Use 3"),ipw61s.e("Local Use 4"),ipw61s.e("Local Use 5"),ipw61s.e("Local Use 6"),ipw61s.e("Local Use 7")};
	/// <summary> Severity descriptions.</summary>
	private nsoftware.core.j2cs.ipw61s[] severityNames=new ipw61s[] { ipw61s.e("Emergency: System Is Unusable"),ipw61s.e("Alert: Action Must Be Taken Immediately"),ipw61s.e("Critical Condition"),ipw61s.e("Error Condition"),ipw61s.e("Warning Condition"),ipw61s.e("Notice: Normal But Significant Condition"),ipw61s.e("Informational Message"),ipw61s.e("Debug-level Messages") };
	/// <summary> Month definitions.</summary>
	private static ipw61s[] monthNames=new ipw61s[] { ipw61s.e("Jan "),ipw61s.e("Feb "),ipw61s.e("Mar "),ipw61s.e("Apr "),ipw61s.e("May "),ipw61s.e("Jun "),ipw61s.e("Jul "),ipw61s.e("Aug "),ipw61s.e("Sep "),ipw61s.e("Oct "),ipw61s.e("Nov "),ipw61s.e("Dec ") };
	private ipw61ac owner;
	//-------------------------------//
	//             Methods           //
	//-------------------------------//

/// <summary> NetCmnSyslog constructor.</summary>
	public ipw61p(Object component, Object parameter) : base(component,parameter) {
		if (component is ipw61ac) owner=(ipw61ac)component;
		try {
			a2(0);
			dq(514);
			dn(514);
			t(ipw61s.e("255.255.255.255"));
		}
		catch (ipw61bn e) {
		}
	}

/// <summary> Sends a syslog message with the configured format and content.
/// 
/// <p>This method sends a syslog message to the host with the specified Facility
/// and Severity. A timestamp and the hostname is automatically prepended to the 
/// message header.</p>
/// 
/// <p>After the timestamp and hostname, the Message should be provided. This message
/// should contain the process number, if one is desired, and the contents of the
/// Message.</p>
/// </summary>
	public void i8(int facility, int severity, ipw61s message)
	 {
		// The facility fills the top five bits and the severity the low three, so facility 4 with
		// severity 2 gives 4*8+2 = 34; facilities above 31 and severities above 7 are cut by the
		// masks.
		byte priority=(byte)(((facility<<3)&248)|(severity&7));
		DateTime now=DateTime.Now;
		int month=now.Month-1;
		int day=now.Day;
		int hour=now.Hour;
		int minute=now.Minute;
		int second=now.Second;
		ipw61s timestamp,hostname,packet;
		// The day is padded with a space and the time fields with zeros so that the stamp always
		// has the fixed form "Mmm dd hh:mm:ss " that the parser checks again.
		timestamp=ipw61s.e(ipw61s.c(ipw61s.l(monthNames[month],ipw61s.e(day<10 ? " " : "")))+day+" "+(hour<10 ? "0" : "")+hour+":"+(minute<10 ? "0" : "")+minute+":"+(second<10 ? "0" : "")+second+" ");
		try {
			// If the host name cannot be found, an empty name is sent and the single space
			// separator still follows it.
			hostname=ipw61s.e(Dns.GetHostName());
		}
		catch (Exception) {
			hostname=ipw61s.e("");
		}
		// Packet layout: "<priority>", the timestamp, the host name, one space, and then the
		// caller's message unchanged.
		packet=ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<"+priority+">"),timestamp),hostname),ipw61s.e(" ")),message);
		ipw61g.d(base.s);
		try {
			// The socket is activated on first use only, and this happens under the same lock as
			// the send.
			if (!base.c2()) cg(true);
			dy(packet.u());
		}
		finally {
			ipw61g.c(base.s);
		}

	}

/// <summary> Parses an incoming syslog packet.
/// 
/// <p>The priority, timestamp and hostname are read from the packet header when
/// present; the rest of the packet is reported as the message.</p>
/// </summary>
	public override void c7(byte[] packet, ipw61s sourceAddress, int sourcePort)
	 {
		int priority=0;
		int facility=1;
		int severity=5;
		ipw61s timestamp=ipw61s.e("");
		ipw61s hostname=ipw61s.e("");
		ipw61s message=ipw61s.e("");
		ipw61s monthText=ipw61s.e("");
		bool valid=false;
		int position=0;
		int start=0;
		int index=0;
		try {
			// A header starts with '<' followed by at most four digits, since the digit scan stops
			// at index 5.
			if (valid=packet[start++]==60) {
				index=start;
				for (; index<packet.Length&&(index<5&&Char.IsDigit((char)packet[index])); index++) {
				}
			}

			// If the '<' check failed, index is still 0, so this test fails as well and the whole
			// packet becomes the message.
			if (valid=packet[index]==62) {
				priority=Int32.Parse(ipw61s.c(new ipw61s(packet,start,index-start)));
				facility=(priority>>3)&31;
				severity=priority&7;
				index=position=start=index+1;
				// Fifteen bytes are needed after '>' for the timestamp; shorter packets go without
				// timestamp and host name.
				if (valid=(position+15)<packet.Length) {
					monthText=new ipw61s(packet,position,4);
					valid=false;
					// The month text is compared with its trailing space included, so "Jan "
					// matches but "Jan1" does not.
					for (index=0; index<monthNames.Length&&!valid; index++) valid=monthNames[index].i(ipw61s.c(monthText));
					// Only digits, spaces and colons may follow the month, up to 15 bytes from the
					// start of the timestamp.
					for (index=position+4; index<packet.Length&&(index<(start+15)&&valid); index++) valid=Char.IsDigit((char)packet[index])||(packet[index]==32||packet[index]==58);
					if (valid) position=index;
					// When the timestamp check fails, position has not moved, so the timestamp is
					// empty and the message starts right after '>'.
					timestamp=new ipw61s(packet,start,position-start);
					if (packet[position]==32) position++;
					start=position;
				}

				if (valid) {
					while (position<packet.Length&&packet[position++]!=32) {
					}
					// The host name runs up to and includes the space that ends it; a name that
					// reaches the end of the packet marks the packet as not conforming.
					if (valid=position<packet.Length) hostname=new ipw61s(packet,start,position-start);
					if (packet[position]==32) position++;
				}
			}
		}
		catch (Exception) {
		}

		// A packet that fails any check, or throws while being read, is still delivered whole from
		// position, together with the default facility 1 and severity 5.
		message=new ipw61s(packet,position,packet.Length-position);
		ja(facility,severity,timestamp,hostname,message,valid,packet,sourceAddress,sourcePort);
	}

	/// <summary>
	/// Facility and severity numbers outside the name tables are still passed on, along with a
	/// placeholder name.
	/// </summary>
	public void ja(int facility, int severity, ipw61s timestamp, ipw61s hostname, ipw61s message, bool conforms, byte[] packet, ipw61s sourceAddress, int sourcePort)
	 {
		if (owner!=null) {
			ipw61s facilityName;
			try {
				facilityName=facilityNames[facility];
			}
			catch (Exception) {
				facilityName=ipw61s.e("<unknown facility>");
			}

			ipw61s severityName;
			try {
				severityName=severityNames[severity];
			}
			catch (Exception) {
				severityName=ipw61s.e("<unknown severity>");
			}

			owner.bi(facility,facilityName,severity,severityName,timestamp,hostname,message,conforms,packet,sourceAddress,sourcePort);
		}
	}
}

}
