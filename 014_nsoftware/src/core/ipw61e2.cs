/*
 * Reports the host's network settings and per-adapter details, and runs asynchronous DNS lookups
 * in both directions. Global parameters and the adapter list are fetched lazily on first access
 * and cached until eo clears them, and ct picks which cached adapter the per-adapter getters read.
 * b1 and b5 queue a DnsRequest in pendingRequests and start a platform resolve; OnResolved stores
 * the results in d, e and f under the shared lock s, removes the request and raises the
 * per-request event through j3. b2 and b6 start a lookup and then wait until the queue drains, so
 * they return the stored result synchronously.
 */
namespace nsoftware.core {
  using System;
  using System.Collections;
  using System.Text;

  using nsoftware.core.j2cs;

  internal class ipw61e2 : ipw61b6 {
    /// <summary>
    /// Incremented once per started lookup and not reset by eo, so each DnsRequest gets a distinct
    /// id; ed reports it.
    /// </summary>
    private int requestCounter = 0;
    /// <summary>
    /// Cap on simultaneous pending lookups: StartResolve refuses a new one when the count reaches
    /// it, and cw refuses to change it while any lookup is pending.
    /// </summary>
    private int maxRequests = 1000;
    private ArrayList pendingRequests = new ArrayList();
    /// <summary>
    /// Last lookup results, written by OnResolved under s. For an address lookup d gets the host
    /// name and e the queried address; for a name lookup d gets the queried name, e the first
    /// address and f the remaining ones.
    /// </summary>
    protected string d = "";
    protected string e = "";
    protected string f = "";
    /// <summary>
    /// Filled on first use by any of the parameter getters and dropped by eo.
    /// </summary>
    private nsoftware.Sys.Internal.Private.NetworkParameters networkParams = null;
    /// <summary>
    /// One-based position of currentAdapter in adapters; 0 means no adapter is selected.
    /// </summary>
    private int adapterIndex = 0;
    private nsoftware.Sys.Internal.Private.IPInterface currentAdapter = null;
    private nsoftware.Sys.Internal.Private.IPInterface[] adapters = null;
    /// <summary>
    /// Stays null when the owner is not an ipw61l, in which case j and j3 raise nothing.
    /// </summary>
    private ipw61l events = null;

	internal ipw61e2(object owner, object syncRoot) : base(syncRoot) {
		if(owner is ipw61l) { 
			events = (ipw61l)owner;
		}
		// Starts from the cleared state, so every cache loads lazily on first access.
		eo();
	}

	/// <summary>
	/// Handles the MaxRequests setting itself and passes every other setting to the base. When
	/// setting.b() is false, the value from setting.c() goes through cw and the result is
	/// ipw61bp.d; otherwise the current limit is appended to ipw61bp.d, so with the default it is
	/// that text followed by 1000.
	/// </summary>
	protected internal override ipw61s c9(ipw61en setting) {
		ipw61s result;
		if(setting.a(ipw61s.e("MaxRequests"))) {
			if(!setting.b()) {
				cw(setting.c());
				result = ipw61bp.d;
			} else {
				result = ipw61s.e(ipw61s.c(ipw61bp.d) + en());
			}
		} else {
			result = base.c9(setting);
		}
		return result;
	}

	public bool ea() {
		// Parameters are read from the platform once and then reused; eo forces a fresh read.
		if(networkParams == null) {
			networkParams = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetNetworkParams();
		}
		bool result = networkParams.proxyEnabled;
		return result;
	}

	public bool ez() {
		if(networkParams == null) {
			networkParams = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetNetworkParams();
		}
		bool result = networkParams.routingEnabled;
		return result;
	}

	public string fc() {
		if(networkParams == null) {
			networkParams = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetNetworkParams();
		}
		string result = networkParams.scopeId;
		return result;
	}

	public string fa() {
		if(networkParams == null) {
			networkParams = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetNetworkParams();
		}
		string result = networkParams.domainName;
		return result;
	}

	public string ev() {
		if(networkParams == null) {
			networkParams = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetNetworkParams();
		}
		string result;
		// Maps the known node type codes to names; any other value is reported with its number, so
		// 16 gives OTHER (16).
		switch(networkParams.nodeType) {
			case 1:
				result = "BROADCAST";
				break;
			case 2:
				result = "PEERTOPEER";
				break;
			case 4:
				result = "MIXED";
				break;
			case 8:
				result = "HYBRID";
				break;
			default:
				result = "OTHER (" + networkParams.nodeType + ")";
				break;
		}
		return result;
	}

	public string eb() {
		if(networkParams == null) {
			networkParams = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetNetworkParams();
		}
		string result = networkParams.otherDNSServers;
		return result;
	}

	public bool ey() {
		if(networkParams == null) {
			networkParams = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetNetworkParams();
		}
		bool result = networkParams.dnsEnabled;
		return result;
	}

	public int eq() {
		// Loads the list on the first call; a null result counts as zero adapters.
		if(adapters == null) {
			em();
		}
		int result = adapters == null ? 0 : adapters.Length;
		return result;
	}

	public void ct(int index) {
		// Indexes are one-based, so valid values run from 1 to eq(). Calling eq here also loads
		// the list if it is not loaded yet.
		if(index < 1 || index > eq()) {
			throw new ipw61bn(310, ipw61s.e("Adapter index out of range."));
		}
		adapterIndex = index;
		currentAdapter = adapters[index - 1];
	}

	public int ee() {
		int result = adapterIndex;
		return result;
	}

	public string ep() {
		// Reading any adapter property before a selection loads the list and selects the first
		// adapter.
		if(currentAdapter == null) {
			em();
		}
		string result;
		// Known interface type codes map to names; any other code yields an empty string rather
		// than OTHER.
		switch(currentAdapter.adapterType) {
			case 1:
				result = "OTHER";
				break;
			case 6:
				result = "ETHERNET";
				break;
			case 9:
				result = "TOKENRING";
				break;
			case 15:
				result = "FDDI";
				break;
			case 23:
				result = "PPP";
				break;
			case 24:
				result = "LOOPBACK";
				break;
			case 28:
				result = "SLIP";
				break;
			default:
				result = "";
				break;
		}
		return result;
	}

	public string eu() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.adapterName;
		return result;
	}

	public string e2() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.description;
		return result;
	}

	public string e3() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.physicalAddress;
		return result;
	}

	public int d8() {
		if(currentAdapter == null) {
			em();
		}
		int result = currentAdapter.index;
		return result;
	}

	public bool e0() {
		if(currentAdapter == null) {
			em();
		}
		bool result = currentAdapter.dhcpEnabled;
		return result;
	}

	public string d9() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.dhcpServers;
		return result;
	}

	public string e4() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.ipAddress;
		return result;
	}

	public string e7() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.subnetMask;
		return result;
	}

	public string ec() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.otherIPAddresses;
		return result;
	}

	public string ej() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.gateways;
		return result;
	}

	public string fd() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.dnsServer;
		return result;
	}

	public bool e1() {
		if(currentAdapter == null) {
			em();
		}
		bool result = currentAdapter.usesWINS;
		return result;
	}

	public string e8() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.primaryWINSServer;
		return result;
	}

	public string e5() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.secondaryWINSServer;
		return result;
	}

	public string el() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.leaseObtained.ToString();
		return result;
	}

	public string er() {
		if(currentAdapter == null) {
			em();
		}
		string result = currentAdapter.leaseExpires.ToString();
		return result;
	}

	/// <summary>
	/// Reloads the adapter list from the platform and selects the first entry through ct; with no
	/// adapters the index becomes 0.
	/// </summary>
	internal void em() {
		adapters = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetAdapterInfo();
		if(adapters != null && adapters.Length > 0) {
			ct(1);
		} else {
			adapterIndex = 0;
		}
	}

	/// <summary>
	/// Clears lookup results and cached network data and drops every pending lookup; requestCounter
	/// and maxRequests keep their values.
	/// </summary>
	internal void eo() {
		e = d = f = "";
		networkParams = null;
		adapters = null;
		currentAdapter = null;
		adapterIndex = 0;
		cu(0);
	}

	/// <summary>
	/// The limit can only change while nothing is pending, so it never drops below the number of
	/// requests already started.
	/// </summary>
	public void cw(int value) {
		lock(s) {
			if(pendingRequests.Count > 0) {
				throw new ipw61ag(132);
			}
			maxRequests = value;
		}
	}

	public int en() {
		int result = maxRequests;
		return result;
	}

	/// <summary>
	/// The adapter list is reloaded so the lease data reflects the release, and currentAdapter
	/// is taken again from the reloaded list at the same index.
	/// </summary>
	public void es() {
		// Acts on the platform index of the selected adapter; d8 also loads the list if nothing is
		// selected yet.
		nsoftware.Sys.Internal.Private.CIPHlpAPI.DHCPRelease(d8());
		adapters = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetAdapterInfo();
		ReselectAdapter();
	}

	/// <summary>
	/// Keeps the previous currentAdapter when the reloaded list no longer has the selected
	/// position, for example index 3 after the list shrank to 2 entries.
	/// </summary>
	private void ReselectAdapter() {
		if(adapters != null && adapterIndex >= 1 && adapterIndex <= adapters.Length) {
			currentAdapter = adapters[adapterIndex - 1];
		}
	}

	public void ef() {
		// Same reload-and-reselect steps as es, after asking the platform to renew the lease.
		nsoftware.Sys.Internal.Private.CIPHlpAPI.DHCPRenew(d8());
		adapters = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetAdapterInfo();
		ReselectAdapter();
	}

	public string b3(string address) {
		string result = nsoftware.Sys.Internal.Private.CIPHlpAPI.GetMacAddress(address);
		return result;
	}

	/// <summary>
	/// Reverse lookup returning d, the resolved host name. The wait covers every pending lookup, so
	/// one started earlier can delay this call.
	/// </summary>
	internal string b2(string address) {
		b1(address);
		WaitForResolve();
		string result = d;
		return result;
	}

	/// <summary>
	/// Forward lookup returning e, the first address, after all pending lookups finish; e is empty
	/// when the name had no addresses.
	/// </summary>
	internal string b6(string hostName) {
		b5(hostName);
		WaitForResolve();
		string result = e;
		return result;
	}

	/// <summary>
	/// Waits until no resolve is pending, so a lookup that returns its result returns it once it
	/// is in.
	/// </summary>
	private void WaitForResolve() {
		// The loop calls hc repeatedly until OnResolved has removed every request from
		// pendingRequests.
		ipw61g.d(s);
		try {
			e6();
			while(pendingRequests.Count > 0) {
				hc();
			}
		} finally {
			ipw61g.c(s);
		}
	}

	/// <summary>
	/// The request is added before the platform resolve starts, so a callback that arrives at once
	/// can find it in pendingRequests. With the default limit, a 1001st concurrent lookup is
	/// refused.
	/// </summary>
	private void StartResolve(string query, int kind) {
		ipw61g.d(s);
		try {
			if(pendingRequests.Count == maxRequests) {
				throw new ipw61ag(131);
			}
			DnsRequest request = new DnsRequest(query, kind, requestCounter++);
			pendingRequests.Add(request);
			System.Net.Dns.BeginResolve(query, new System.AsyncCallback(OnResolved), request);
		} finally {
			ipw61g.c(s);
		}
	}

	/// <summary>
	/// Runs on a platform callback. Requests no longer in pendingRequests, such as ones trimmed by
	/// cu or eo, are ignored, so their results are not stored.
	/// </summary>
	private void OnResolved(IAsyncResult asyncResult) {
		DnsRequest request = (DnsRequest)asyncResult.AsyncState;
		if(!pendingRequests.Contains(request)) {
			return;
		}
		ipw61bn error = null;
		System.Net.IPHostEntry entry;
		string otherAddresses = "";
		string address = "";
		string hostName = "";
		try {
			entry = System.Net.Dns.EndResolve(asyncResult);
		} catch(System.Exception ex) {
			error = new ipw61bn(ex);
			CompleteRequest(request, error);
			return;
		}
		switch(request.kind) {
		// Address lookup: d gets the resolved host name, and e gets the address that was queried.
		case 1:
			try {
				hostName = entry.HostName;
				address = entry.AddressList.Length > 0 ? entry.AddressList[0].ToString() : "";
			} catch (System.IO.IOException ex) { 
				error = new ipw61bn(ex);
			}
			ipw61g.d(s);
			try {
				d = hostName;
				e = request.query;
				CompleteRequest(request, error);
			} finally {
				ipw61g.c(s);
			}
			break;
		// Name lookup: the first address goes to e and the rest to f, separated by single spaces.
		// Three addresses A, B, C give e = A and f = "B C"; a single address leaves f empty.
		case 2:
			try {
				hostName = entry.HostName;
				System.Net.IPAddress[] addresses = entry.AddressList;
				int count = addresses.Length;
				StringBuilder builder = new StringBuilder();
				// Starts at 1 because index 0 is reported separately as the primary address.
				for(int index = 1; index < count; ++index) {
					builder.Append(addresses[index].ToString());
					if(index < count - 1) {
						builder.Append(" ");
					}
				}
				otherAddresses = builder.ToString();
				address = count > 0 ? addresses[0].ToString() : "";
			} catch (System.IO.IOException ex) { 
				error = new ipw61bn(ex);
			}
			ipw61g.d(s);
			try {
				d = request.query;
				e = address;
				f = otherAddresses;
				CompleteRequest(request, error);
			} finally {
				ipw61g.c(s);
			}
			break;
		}
	}

	/// <summary>
	/// Raises the general error event first when there is an error, then removes the request so
	/// waiters can finish, then raises the per-request event with its id and status.
	/// </summary>
	private void CompleteRequest(DnsRequest request, ipw61bn error) {
		if(error != null) {
			j(error);
		}
		pendingRequests.Remove(request);
		j3(request.requestId, error);
	}

	internal void b1(string address) {
		StartResolve(address, 1);
	}

	internal string ex() {
		ipw61g.d(s);
		try {
			return e;
		} finally {
			ipw61g.c(s);
		}
	}

	/// <summary>
	/// These getters, like fb, ei, eh and ek, always return an empty string or 0 here.
	/// </summary>
	internal string et() {
		string result = "";
		return result;
	}

	internal void b5(string hostName) {
		StartResolve(hostName, 2);
	}

	internal string eg() {
		ipw61g.d(s);
		try {
			return d;
		} finally {
			ipw61g.c(s);
		}
	}

	/// <summary>
	/// Returns the local machine's host name, or an empty string when the call throws an
	/// IOException.
	/// </summary>
	internal string ew() {
		try {
			return System.Net.Dns.GetHostName();
		} catch (System.IO.IOException) {
			return "";
		}
	}

	internal string e9() {
		ipw61g.d(s);
		try {
			return f;
		} finally {
			ipw61g.c(s);
		}
	}

	/// <summary>
	/// Trims pending lookups to at most count, dropping the oldest first; a negative count acts as
	/// 0. With 5 pending, cu(2) removes the first 3, and their later callbacks are ignored.
	/// </summary>
	internal void cu(int count) {
		if(count < 0) {
			count = 0;
		}
		ipw61g.d(s);
		try {
			while(pendingRequests.Count > count) {
				pendingRequests.RemoveAt(0);
			}
		} finally {
			ipw61g.c(s);
		}
	}

	internal int fe() {
		ipw61g.d(s);
		try {
			return pendingRequests.Count;
		} finally {
			ipw61g.c(s);
		}
	}

	internal int ed() {
		ipw61g.d(s);
		try {
			return requestCounter;
		} finally {
			ipw61g.c(s);
		}
	}

	internal string fb() {
		string result = "";
		return result;
	}

	internal string ei() {
		string result = "";
		return result;
	}

	/// <summary>
	/// b0, cv and b4 always throw ipw61bn with code 702 and store nothing.
	/// </summary>
	internal void b0(string value) {
		throw new ipw61bn(702);
	}

	internal int ek() {
		int result = 0;
		return result;
	}

	internal void cv(int value) {
		throw new ipw61bn(702);
	}

	internal string eh() {
		string result = "";
		return result;
	}

	internal void b4(string value) {
		throw new ipw61bn(702);
	}

	/// <summary>
	/// Reports one request's outcome: the error's code and message, or 0 and OK on success.
	/// </summary>
	internal void j3(int requestId, ipw61bn error) {
		if(events != null) {
			if(error != null) {
				events.n(requestId, error.b(), error.da());
			} else {
				events.n(requestId, 0, ipw61s.e("OK"));
			}
		}
	}

	/// <summary>
	/// General event without a request id, using the same code and message scheme as j3.
	/// </summary>
	internal void j(ipw61bn error) {
		if(events != null) {
			if(error != null) {
				events.n(error.b(), error.da());
			} else {
				events.n(0, ipw61s.e("OK"));
			}
		}
	}

}
}
