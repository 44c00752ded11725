/*
 * Exception with the fixed message "Host unknown.", thrown by ipw61h when a name resolves to no
 * addresses.
 */
using System;

namespace nsoftware.core.j2cs{
	
	internal class ipw61b : System.Exception {
		internal ipw61b() : base("Host unknown."){
			return;
		}
	}
}
