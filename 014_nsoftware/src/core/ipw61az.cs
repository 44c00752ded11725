/*
 * Issues WebDAV requests (LOCK, UNLOCK, MKCOL, COPY, MOVE, DELETE, PROPFIND and PROPPATCH) on top
 * of the inherited ipw61am client. Each request builds header text from the extra headers plus
 * Depth, Timeout, If, Lock-Token or Overwrite lines, and builds an XML body from static DAV:
 * fragments. Properties are held in four parallel lists (names, values, operations, statuses) and
 * request attributes in two more, and the public accessors index all of them from 1. Every request
 * passes its verb to au, calls c2(2), and resets the verb to empty in a finally block.
 * PROPFIND-style calls clear the lists and reset _handler, which cr feeds with successful response
 * bodies, while the event overrides forward to _callback when one was supplied.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61az : ipw61am
	{
		/// <summary>
		/// Constant XML fragments for request bodies, assigned once in the static constructor.
		/// </summary>
		static ipw61s _request_prefix, _propfind_start, _request_end, _update_start, _update_end, _prop_start, _prop_end, _lockinfo_start, _lockinfo_end, _lockscope_start, _lockscope_end;
		static ipw61s _locktype_start, _locktype_end, _owner_start, _owner_end, _href_start, _href_end, _propname, _allprop, _exclusive, _shared, _write;
		/// <summary>
		/// Indexed by a property's operation value: 0 and 1 both give D:set and 2 gives D:remove,
		/// so an operation outside 0..2 makes createPPatchBody throw IndexOutOfRangeException.
		/// </summary>
		static ipw61s[] _operation_start;
		static ipw61s[] _operation_end;

		ipw61s _extraHeaders;
		ipw61s _copyBody;
		ipw61s _locktoken;
		ipw61s _scope;
		ipw61s _type;
		ipw61s _owner;
		/// <summary>
		/// Holds Timeout header text such as "Second-300" or "Infinite", or empty for no header; cw
		/// encodes it and ed decodes it.
		/// </summary>
		ipw61s _timeout;
		ipw61eb _handler;
		bool _overwrite;
		/// <summary>
		/// Stored by m, then handed to base.m only for the length of x and to bl only for the
		/// length of u.
		/// </summary>
		protected internal ipw61s aq;
		ipw61ey _callback = null;
		/// <summary>
		/// Picks the Depth header in DepthHeader: 1 sends 0, 2 sends 1, 3 sends infinity, and any
		/// other value sends none.
		/// </summary>
		internal int aay = 0;
		/// <summary>
		/// Set to 1 by doPFind; cr parses response bodies only while it is 1.
		/// </summary>
		int _responseMode = 0;
		/// <summary>
		/// Entry i of each resource list describes the same property; c3 grows and cuts all four
		/// together.
		/// </summary>
		ipw61o _resourcenames = new ipw61o();
		ipw61o _resourcevalues = new ipw61o();
		ipw61o _resourceoperations = new ipw61o();
		ipw61o _resourcestatuses = new ipw61o();
		ipw61o _attributenames = new ipw61o();
		ipw61o _attributevalues = new ipw61o();
		/// <summary>
		/// Read and written through the "ForceDisconnection" key in c9 and checked in o.
		/// </summary>
		bool _forceDisconnection = false;
		/// <summary>
		/// True only while s sends its empty-bodied PROPFIND.
		/// </summary>
		internal bool @as = false;

		/// <summary>
		/// The callback is kept only when the component implements ipw61ey, so every event override
		/// checks _callback for null.
		/// </summary>
		public ipw61az(object component, object target) : base(component, target)
		{
			if (component is ipw61ey) _callback = (ipw61ey)component;
			// Fills the string fields with ipw61bp.d defaults that later length checks such as
			// _timeout.s() read; an ipw61bn raised during the reset is ignored.
			try {el();} catch (ipw61bn) {}
			dm(0);
			_handler = new ipw61eb(this, target);
		}

		public void af(ipw61s newValue)
		{
			_extraHeaders = ipw61b2.v(newValue);
		}

		public ipw61s e1()
		{
			ipw61s returnValue = _extraHeaders;
			return returnValue;
		}

		public void cz(int newValue)
		{
			aay = newValue;
		}

		public int ee()
		{
			int returnValue = aay;
			return returnValue;
		}

		/// <summary>
		/// Appends nothing when aay is outside 1..3, so the server applies its own default depth.
		/// </summary>
		private void DepthHeader(j2cs.ipw61r headers)
		{
			switch (aay)
			{
				case 1:
					headers.i("Depth: 0\r\n"); 
					break;
				case 2:
					headers.i("Depth: 1\r\n"); 
					break;
				case 3:
					headers.i("Depth: infinity\r\n"); 
					break;
			}
		}

		public override ipw61s l()
		{
			ipw61s returnValue = aq;
			return returnValue;
		}

		public override void m(ipw61s newValue)
		{
			// The ipw61g.c call sits in finally so it runs on base.s even when ipw61b2.x throws.
			ipw61g.d(base.s);
			try
			{
				aq = ipw61b2.x(newValue);
			}
			finally
			{
				ipw61g.c(base.s);
			}
		}

		public void r(ipw61s newValue)
		{
			// Null is replaced by ipw61bp.d so the .s() length checks in q, y and CopyOrMove never
			// meet a null reference.
			_locktoken = newValue == null ? ipw61bp.d : newValue;
		}

		public ipw61s ej()
		{
			ipw61s returnValue = _locktoken;
			return returnValue;
		}

		public void ab(ipw61s newValue)
		{
			_scope = newValue == null ? ipw61bp.d : newValue;
		}

		public ipw61s eh()
		{
			ipw61s returnValue = _scope;
			return returnValue;
		}

		public void v(ipw61s newValue)
		{
			_type = newValue == null ? ipw61bp.d : newValue;
		}

		public ipw61s em()
		{
			ipw61s returnValue = _type;
			return returnValue;
		}

		public void ac(ipw61s newValue)
		{
			_owner = newValue == null ? ipw61bp.d : newValue;
		}

		public ipw61s ek()
		{
			ipw61s returnValue = _owner;
			return returnValue;
		}

		public void cw(int newValue)
		{
			// Examples: 0 gives empty text and no Timeout header, -1 gives "Infinite", and 300
			// gives "Second-300".
			_timeout = ipw61s.e(newValue == 0 ? "" : newValue == -1 ? "Infinite" : "Second-" + newValue);
		}

		public int ed()
		{
			int returnValue;
			// Parses the digits after the seven-character "second-" prefix, so "second-300"
			// returns 300; "infinite" returns -1 and anything else, empty included, returns 0.
			// Non-numeric digits make long.Parse throw, and the cast keeps only the low 32 bits.
			if (_timeout.t().StartsWith("second-")) returnValue = (int)long.Parse(_timeout.o("second-".Length));
			else if (_timeout.t().Equals("infinite")) returnValue = -1;
			else returnValue = 0;
			return returnValue;
		}

		public int eg()
		{
			int returnValue = _attributevalues.g();
			return returnValue;
		}

		/// <summary>
		/// Negative counts throw ipw61dq(231); a smaller count is passed to c on both attribute
		/// lists, and a larger one appends empty names and values until both reach it.
		/// </summary>
		public void c1(int newValue)
		{
			if ((newValue < 0)) 
			{
				throw new ipw61dq(231);
			}
			if ((newValue < _attributevalues.g())) 
			{
				_attributevalues.c(newValue);
				_attributenames.c(newValue);
			}
			else
			{
				for (; _attributevalues.g() < newValue; _attributevalues.q(""), _attributenames.q(""));
			}
		}

		/// <summary>
		/// Valid indexes run from 1 to eg(); anything else throws ipw61dq(232).
		/// </summary>
		void validateLockIndex(int lockindex)
		{
			if ((lockindex < 1 || lockindex > eg())) 
			{
				throw new ipw61dq(232);
			}
		}

		public ipw61s c5(int lockindex)
		{
			validateLockIndex(lockindex);
			// The pre-decrement turns the 1-based index into the list's 0-based position.
			ipw61s returnValue = (ipw61s)_attributenames.b(--lockindex);
			return returnValue;
		}

		public void ic(int lockindex, ipw61s newValue)
		{
			validateLockIndex(lockindex);
			_attributenames.j(newValue, --lockindex);
		}

		public ipw61s cy(int lockindex)
		{
			validateLockIndex(lockindex);
			ipw61s returnValue = (ipw61s)_attributevalues.b(--lockindex);
			return returnValue;
		}

		public void h8(int lockindex, ipw61s newValue)
		{
			validateLockIndex(lockindex);
			_attributevalues.j(newValue, --lockindex);
		}

		/// <summary>
		/// Emits a leading space and name="value" for each attribute, so attribute a with value b
		/// yields ' a="b"'. An ipw61bn partway through stops the loop and keeps the text built so
		/// far.
		/// </summary>
		ipw61s formatAttributes()
		{
			j2cs.ipw61r outvalues = new j2cs.ipw61r();
			try
			{
				int locknum;
				for (locknum = 1; (locknum <= eg()); locknum++)
				{
					outvalues.i(" ").i(ipw61s.c(ipw61s.l(c5(locknum), ipw61s.e("=\""))))
						.i(ipw61s.c(ipw61s.l(cy(locknum), ipw61s.e("\""))));
				}
			}
			catch (ipw61bn)
			{
			}

			ipw61s returnValue = outvalues.g();
			return returnValue;
		}

		/// <summary>
		/// Same resizing rule as c1, but new entries get ipw61bp.d for name, value and status and
		/// operation 1, which createPPatchBody sends as D:set.
		/// </summary>
		public void c3(int newValue)
		{
			if ((newValue < 0)) 
			{
				throw new ipw61dq(231);
			}
			if ((newValue < _resourcenames.g())) 
			{
				_resourcenames.c(newValue);
				_resourcevalues.c(newValue);
				_resourceoperations.c(newValue);
				_resourcestatuses.c(newValue);
			}
			else
			{
				while (_resourcenames.g() < newValue)
				{
					_resourcenames.q(ipw61bp.d);
					_resourcevalues.q(ipw61bp.d);
					_resourcestatuses.q(ipw61bp.d);
					_resourceoperations.m(1);
				}
			}
		}

		public int ef()
		{
			int returnValue = _resourcenames.g();
			return returnValue;
		}

		void validateResourceIndex(int resourceindex)
		{
			if ((resourceindex < 1 || resourceindex > ef())) 
			{
				throw new ipw61dq(232);
			}
		}

		public void ia(int resourceindex, ipw61s newValue)
		{
			validateResourceIndex(resourceindex);
			_resourcenames.j(newValue, --resourceindex);
		}

		public ipw61s c4(int resourceindex)
		{
			validateResourceIndex(resourceindex);
			ipw61s returnValue = ipw61s.e((_resourcenames.b(--resourceindex).ToString()));
			return returnValue;
		}

		public void ib(int resourceindex, ipw61s newValue)
		{
			validateResourceIndex(resourceindex);
			_resourcevalues.j(newValue, --resourceindex);
		}

		public ipw61s c0(int resourceindex)
		{
			validateResourceIndex(resourceindex);
			ipw61s returnValue;
			// The value is returned only when the property's status matches "OK"; otherwise an
			// ipw61bn carrying the status is thrown. cv is called before the decrement, so it
			// still gets the 1-based index.
			if ((cv(resourceindex).g("OK")))
				returnValue = ipw61s.e((_resourcevalues.b(--resourceindex).ToString()));
			else
			{
				throw new ipw61bn(cv(resourceindex));
			}
			return returnValue;
		}

		public ipw61s cv(int resourceindex)
		{
			validateResourceIndex(resourceindex);
			ipw61s returnValue = ipw61s.e((_resourcestatuses.b(--resourceindex).ToString()));
			return returnValue;
		}

		public void h9(int resourceindex, ipw61s newValue)
		{
			validateResourceIndex(resourceindex);
			_resourcestatuses.j(newValue, --resourceindex);
		}

		public void hk(int resourceindex, int newValue)
		{
			validateResourceIndex(resourceindex);
			_resourceoperations.j(newValue, --resourceindex);
		}

		public int cx(int resourceindex)
		{
			validateResourceIndex(resourceindex);
			int returnValue = (int)_resourceoperations.b(--resourceindex);
			return returnValue;
		}

		/// <summary>
		/// For "ForceDisconnection", a true ckey.b() returns the current flag as text; otherwise
		/// the flag is set from ckey.e() and ipw61bp.d is returned. All other keys go to the base
		/// class.
		/// </summary>
		protected internal override ipw61s c9(ipw61en ckey)
		{
			ipw61s returnValue;
			if (ckey.a(ipw61s.e("ForceDisconnection")))
			{
				if (ckey.b())
					returnValue = ipw61s.e(string.Concat(ipw61s.c(ipw61bp.d), _forceDisconnection));
				else
				{
					_forceDisconnection = ckey.e();
					returnValue = ipw61bp.d;
				}
			}
			else
			{
				returnValue = base.c9(ckey);
			}
			return returnValue;
		}

		/// <summary>
		/// Reuses the slot of an existing name. Failing that, it reuses the first slot whose name
		/// and value are both ipw61bp.d, and failing both it appends a new name and value.
		/// </summary>
		public void ho(ipw61s name, ipw61s value)
		{
			int index = _resourcenames.n(name);

			if ((index == -1)) 
			{
				for (int x = 0; x < _resourcenames.g(); x++)
				{
					// l resumes the search from x, and the loop's x++ then moves past the
					// empty-name slot that was just checked.
					x = _resourcenames.l(ipw61bp.d, x);
					if ((x == -1))
						break;
					if (_resourcevalues.b(x).Equals(ipw61bp.d))
					{
						index = x;
						break;
					}
				}
			}
			if ((index == -1))
			{
				_resourcenames.q(name);
				_resourcevalues.q(value);
			}
			else
			{
				_resourcenames.j(name, index);
				_resourcevalues.j(value, index);
			}
		}

		/// <summary>
		/// Grows the attribute count by one and fills the new last slot, so repeated calls append
		/// in order.
		/// </summary>
		public void hq(ipw61s name, ipw61s value)
		{
			c1((eg() + 1));
			ic(eg(), name);
			h8(eg(), value);
		}

		/// <summary>
		/// Linear search for the first matching name; its value comes through c0, so a non-OK
		/// status throws, and no match throws ipw61dq(233).
		/// </summary>
		public ipw61s w(ipw61s propname)
		{
			int x;
			for (x = 1; (x <= ef()); x++)
			{
				if ((c4(x).g(ipw61s.c(propname))))
				{
					ipw61s returnValue = c0(x);
					return returnValue;
				}
			}
			throw new ipw61dq(233);
		}

		public void el()
		{
			n();
		}

		protected internal override void n()
		{
			base.n();
			// Every string field gets ipw61bp.d here; the length checks elsewhere depend on none
			// of them being null.
			_extraHeaders = _copyBody = _locktoken = _scope = _type = _owner = _timeout = ipw61bp.d;
			aq = ipw61bp.d;
			aay = 0;
			_overwrite = false;
			try
			{
				c3(0);
			}
			catch (ipw61bn)
			{
			}
		}

		/// <summary>
		/// A lock with no stored token sends a lockinfo body to create a new lock. With a token it
		/// sends only an "If" header naming that token and no body.
		/// </summary>
		public void q(ipw61s parameter)
		{
			j2cs.ipw61r postheaders = GetLockHeaders();
			DepthHeader(postheaders);
			if ((_timeout.s() > 0))
				postheaders.i("Timeout: ").i(ipw61s.c(_timeout)).i(ipw61s.c(ipw61bp.g));

			if ((_locktoken.s() > 0))
				postheaders.i("If: (<").i(ipw61s.c(_locktoken)).i(ipw61s.c(ipw61s.l(ipw61s.e(">)"), ipw61bp.g)));
			
			ax(parameter);
			au(ipw61s.e("LOCK"));
			base.af(postheaders.g());
			if ((_locktoken.s() == 0))
				dz(ipw61b2.s(createLockRequestBody()));

			// The finally clears the verb and body so later requests on this object don't resend
			// LOCK data.
			try
			{
				c2(2);
			}
			finally
			{
				au(ipw61s.e(""));
				dz(ipw61bp.b);
			}
			// On a 200 reply the lock properties are read back from the response XML, replacing
			// what the caller set. Missing type, scope, owner or timeout become empty, but a
			// missing lock token throws ipw61v(476).
			if ((a0(fa()).g("200")))
			{
				ipw61d4 xmldoc = new ipw61d4(null, base.s);
				xmldoc.ch(true);
				xmldoc.u(((ipw61bp)this).q.l(fq()));

				try
				{
					// The [1] selects the first child inside locktype and lockscope, whose value
					// es() reads; the owner, timeout and token paths read a leaf with en().
					xmldoc.x(ipw61s.e("/DAV:prop/DAV:lockdiscovery/DAV:activelock/DAV:locktype[1]"));
					_type = xmldoc.es();
				}
				catch (ipw61bn)
				{
					_type = ipw61bp.d;
				}
				try
				{
					xmldoc.x(ipw61s.e("/DAV:prop/DAV:lockdiscovery/DAV:activelock/DAV:lockscope[1]"));
					_scope = xmldoc.es();
				}
				catch (ipw61bn)
				{
					_scope = ipw61bp.d;
				}

				try
				{
					xmldoc.x(ipw61s.e("/DAV:prop/DAV:lockdiscovery/DAV:activelock/DAV:owner/DAV:href"));
					_owner = xmldoc.en();
				}
				catch (ipw61bn)
				{
					_owner = ipw61bp.d;
				}

				try
				{
					xmldoc.x(ipw61s.e("/DAV:prop/DAV:lockdiscovery/DAV:activelock/DAV:timeout"));
					_timeout = xmldoc.en();
				}
				catch (ipw61bn)
				{
					_timeout = ipw61bp.d;
				}

				try
				{
					xmldoc.x(ipw61s.e("/DAV:prop/DAV:lockdiscovery/DAV:activelock/DAV:locktoken/DAV:href"));
					_locktoken = xmldoc.en();
				}
				catch (ipw61bn)
				{
					throw new ipw61v(476);
				} //must provide a locktoken
			}

			else
			{
				// Any reply status other than 200 throws ipw61v built from fa() and fq().
				throw new ipw61v(fa(), fq());
			}
		}
		
		/// <summary>
		/// UNLOCK names the token in a Lock-Token header, not the If header that LOCK uses, and
		/// does not check the reply status.
		/// </summary>
		public void y(ipw61s parameter)
		{
			j2cs.ipw61r postheaders = GetLockHeaders();
			if ((_locktoken.s() > 0))
				postheaders.i("Lock-Token: <").i(ipw61s.c(_locktoken)).i(ipw61s.c(ipw61s.l(ipw61s.e(">"), ipw61bp.g)));
			
			base.af(postheaders.g());
			ax(parameter);
			au(ipw61s.e("UNLOCK"));
			try
			{
				c2(2);
			}
			finally
			{
				au(ipw61s.e(""));
			}
		}

		public void p(ipw61s parameter)
		{
			base.af(GetLockHeaders().g());
			ax(parameter);
			au(ipw61s.e("MKCOL"));
			try
			{
				c2(2);
			}
			finally
			{
				au(ipw61s.e(""));
			}
			// A 207 Multi-Status reply is treated as failure and throws ipw61v(471) with the
			// status.
			if ((a0(fa()).g("207")))
				throw new ipw61v(471, fa());
		}
		
		/// <summary>
		/// Putting ipw61bp.d back in finally means aq reaches base.m only for this one call.
		/// </summary>
		public void x(ipw61s parameter)
		{
			try
			{
				base.m(aq);
				base.af(GetLockHeaders().g());
				bf(parameter);
			}
			finally
			{
				base.m(ipw61bp.d);
			}
		}

		public void kb(ipw61s parameter, byte[] data)
		{
			// The data stays in place for bj only; finally resets it to ipw61bp.b.
			dz(data);
			base.af(GetLockHeaders().g());
			try
			{
				bj(parameter);
			}
			finally
			{
				dz(ipw61bp.b);
			}
		}
		
		public void u(ipw61s parameter)
		{
			try
			{
				bl(aq);
				base.af(GetLockHeaders().g());
				ae(parameter);
			}
			finally
			{
				bl(ipw61bp.d);
			}
		}

		public void hp(ipw61s source, ipw61s destination)
		{
			CopyOrMove(ipw61s.e("COPY"), source, destination);
		}

		public void hn(ipw61s source, ipw61s destination)
		{
			CopyOrMove(ipw61s.e("MOVE"), source, destination);
		}

		public void aa(ipw61s parameter)
		{
			base.af(GetLockHeaders().g());
			ax(parameter);
			au(ipw61s.e("DELETE"));
			try
			{
				c2(2);
			}
			finally
			{
				au(ipw61s.e(""));
			}
			if ((a0(fa()).g("207")))
				throw new ipw61v(471, fa());
		}

		/// <summary>
		/// Sends a propname request, which asks for property names without values; attributes are
		/// not included in this body.
		/// </summary>
		public void z(ipw61s parameter)
		{
			ipw61s searchBody = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(_request_prefix, _propfind_start), ipw61s.e(">")), _propname),
				_request_end); //<propname/>

			doPFind(parameter, ipw61s.e("PROPFIND"), searchBody);
		}

		public void t(ipw61s parameter)
		{
			// createRequestBody runs before doPFind clears the resource list, so the names set by
			// the caller still go into the body.
			doPFind(parameter, ipw61s.e("PROPFIND"), createRequestBody());
		}

		public void ad(ipw61s parameter)
		{
			// The PROPPATCH body is built from the current lists first; doPFind then empties them,
			// so the response refills them with the server's statuses.
			doPFind(parameter, ipw61s.e("PROPPATCH"), createPPatchBody());
		}

		protected internal override void o()
		{
			base.o();
			// After the base handling, cy() runs only when the ForceDisconnection setting is on
			// and f5() is true.
			if ((_forceDisconnection && f5()))
			{
				cy();
			}
		}

		public void s(ipw61s parameter)
		{
			@as = true;
			doPFind(parameter, ipw61s.e("PROPFIND"), ipw61bp.d);
			@as = false;
		}

		/// <summary>
		/// Starts every request's header text from _extraHeaders and adds Cache-Control: no-cache
		/// when fw() is non-empty.
		/// </summary>
		j2cs.ipw61r GetLockHeaders()
		{
			j2cs.ipw61r returnValue = new j2cs.ipw61r(ipw61s.c(_extraHeaders));
			if ((fw().s() > 0))
				returnValue.i(ipw61s.c(ipw61s.l(ipw61s.e("Cache-Control: no-cache"), ipw61bp.g)));
			
			return returnValue;
		}

		void CopyOrMove(ipw61s which, ipw61s source, ipw61s destination)
		{
			j2cs.ipw61r postheaders = GetLockHeaders();
			postheaders.i("Destination: ").i(ipw61s.c(destination)).i(ipw61s.c(ipw61bp.g));
			DepthHeader(postheaders);
			// Overwrite is always sent, with T or F taken from _overwrite, which n resets to
			// false.
			if ((_overwrite))
				postheaders.i("Overwrite: ").i("T").i(ipw61s.c(ipw61bp.g));
			else
				postheaders.i("Overwrite: ").i("F").i(ipw61s.c(ipw61bp.g));

			if ((_locktoken.s() > 0))
				postheaders.i("If: (<").i(ipw61s.c(_locktoken)).i(ipw61s.c(ipw61s.l(ipw61s.e(">)"), ipw61bp.g)));

			// _copyBody is sent as the request body only when it is non-empty.
			if ((_copyBody.s() > 0))
				dz(ipw61b2.s(_copyBody));

			au(which);
			ax(source);
			base.af(postheaders.g()); //set the new headers

			try
			{
				c2(2);
			}
			finally
			{
				au(ipw61s.e(""));
			}
			// As with DELETE and MKCOL, a 207 reply throws ipw61v(471).
			if ((a0(fa()).g("207")))
				throw new ipw61v(471, fa());
		}

		ipw61s createLockRequestBody()
		{
			j2cs.ipw61r lockbody = new j2cs.ipw61r();
			lockbody.i(ipw61s.c(_request_prefix)).i(ipw61s.c(_lockinfo_start));
			if ((_scope.s() > 0))
			{
				ipw61s scopexml = _scope;
				// Only the values exclusive and shared get the "D:" prefix, giving
				// "<D:exclusive/>"; any other scope is inserted as written, so the caller supplies
				// its own prefix.
				if ((scopexml.g(ipw61s.c(_exclusive)) || scopexml.g(ipw61s.c(_shared))))
					scopexml = ipw61s.l(ipw61s.e("D:"), scopexml);

				lockbody.i(ipw61s.c(_lockscope_start)).i("<").i(ipw61s.c(scopexml)).i("/>").i(ipw61s.c(_lockscope_end));
			}
			
			if ((_type.s() > 0))
			{
				ipw61s typexml = _type;
				if ((typexml.g(ipw61s.c(_write))))
					typexml = ipw61s.l(ipw61s.e("D:"), typexml);

				lockbody.i(ipw61s.c(_locktype_start)).i("<").i(ipw61s.c(typexml)).i("/>").i(ipw61s.c(_locktype_end));
			}
			
			// The owner element is always written, so an empty owner still sends an empty D:href.
			lockbody.i(ipw61s.c(_owner_start)).i(ipw61s.c(_href_start)).i(ipw61s.c(_owner))
				.i(ipw61s.c(_href_end)).i(ipw61s.c(_owner_end));
			lockbody.i(ipw61s.c(_lockinfo_end));
			ipw61s returnValue = lockbody.g();
			return returnValue;
		}

		ipw61s createRequestBody()
		{
			j2cs.ipw61r returnValue = new j2cs.ipw61r();
			returnValue.i(ipw61s.c(_request_prefix)).i(ipw61s.c(_propfind_start));
			// With no names it asks for allprop and skips attributes; otherwise each name is
			// appended verbatim inside D:prop, so it must already be element markup.
			if ((_resourcenames.g() == 0))
			{
				returnValue.i(">").i(ipw61s.c(_allprop));
			}
			else
			{
				returnValue.i(ipw61s.c(ipw61s.l(formatAttributes(), ipw61s.e(">")))).i(ipw61s.c(_prop_start));
				int x;
				for (x = 0; x < _resourcenames.g(); x++)
					returnValue.j(_resourcenames.b(x));

				returnValue.i(ipw61s.c(_prop_end));
			}
			
			returnValue.i(ipw61s.c(_request_end));
			ipw61s outbody = returnValue.g();
			return outbody;
		}

		static ipw61s createHeader(ipw61s value)
		{
			// Empty input gives ipw61bp.d. Otherwise o(1) drops the first character before ipw61a
			// parses the rest, and a failed parse, where g() is false, also gives ipw61bp.d.
			value = value.r();
			ipw61s returnValue;
			if ((value.s() < 1))
				returnValue = ipw61bp.d;
			else
			{
				ipw61a header = new ipw61a(ipw61s.e(value.o(1)));
				if (!header.g())
				{
					returnValue = ipw61bp.d;
				}
				else
				{
					returnValue = ipw61s.l(ipw61s.l(ipw61s.e("</"), header.e()), ipw61s.e(">"));
				}
			}
			
			return returnValue;
		}

		ipw61s createPPatchBody()
		{
			j2cs.ipw61r returnValue = new j2cs.ipw61r();
			returnValue.i(ipw61s.c(_request_prefix)).i(ipw61s.c(_update_start)).i(ipw61s.c(ipw61s.l(formatAttributes(), ipw61s.e(">"))));
			int x;
			int operation;
			ipw61s name;
			// The loop runs over the operations count and reads names and values at the same
			// index. Operation 2 yields "<D:remove><D:prop>" plus the name, value and closing tag,
			// then "</D:prop></D:remove>".
			for (x = 0; x < _resourceoperations.g(); x++)
			{
				operation = (int)_resourceoperations.b(x);
				name = (ipw61s)_resourcenames.b(x);
				returnValue.i(ipw61s.c(_operation_start[operation])).i(ipw61s.c(_prop_start))
					.i(ipw61s.c(name)) //tag
					.j(_resourcevalues.b(x)) //value
					.i(ipw61s.c(createHeader(name))) //closetag
					.i(ipw61s.c(_prop_end)).i(ipw61s.c(_operation_end[operation]));
			}
			returnValue.i(ipw61s.c(_update_end));
			ipw61s body = returnValue.g();
			return body;
		}
		
		void doPFind(ipw61s parameter, ipw61s method, ipw61s body)
		{
			j2cs.ipw61r pfheaders = GetLockHeaders();
			DepthHeader(pfheaders);
			base.af(pfheaders.g());
			a1(ipw61s.e("text/xml; charset=\"utf-8\""));
			au(method);
			ax(parameter);
			dz(ipw61b2.s(body));
			// Both lists are emptied and _handler reset before sending, so the response parsed
			// through cr fills them from scratch.
			_responseMode = 1;
			c3(0);
			c1(0);
			_handler.a6();
			try
			{
				c2(2);
			}
			finally
			{
				dz(ipw61bp.b);
				au(ipw61s.e(""));
			}
		}

		public override void cr(int deliverytype, long linenumber, byte[] responseBody)
		{
			// Every body chunk goes to the callback, but only while ((ipw61b6)this).a is null.
			if (_callback != null && ((ipw61b6)this).a == null)
			{
				_callback.bs(linenumber, responseBody);
				try
				{
					// Parsing runs only for delivery type 1 during a PROPFIND-style call with a
					// 2xx status. Parse errors are reported through de, and any other ipw61bn is
					// swallowed.
					if ((deliverytype == 1 && _responseMode == 1 && a0(fa()).k("2")))
					{
						try
						{
							ipw61s responseText = ipw61b2.f(responseBody);
							_handler.u(responseText);
						}
						catch (ipw61bn ex)
						{
							de(ex);
						}
					}
				}
				catch (ipw61bn)
				{
				}
			}
		}

		public override void db(ipw61s requestLine, int recordLength, ipw61s inbuffer, ipw61s outbuffer)
		{
			if ((_callback != null))
			{
				_callback.bs(requestLine, recordLength, inbuffer);
			}
		}

		public override void dc(int currentlineType, ipw61s line)
		{
			if ((_callback != null))
			{
				_callback.bs(currentlineType, line);
			}
		}

		public override void dd(int code, ipw61s text)
		{
			// The base handling always runs; the callback is told only when ((ipw61b6)this).f is
			// set.
			base.dd(code, text);
			if ((_callback != null && ((ipw61b6)this).f != null))
			{
				_callback.bt(code, text);
			}
		}

		public override void ct(ipw61s field, ipw61s value)
		{
			if ((_callback != null && ((ipw61b6)this).a == null))
			{
				_callback.bs(field, value);
			}
		}

		public override void cq(int deliverytype)
		{
			if ((_callback != null && ((ipw61b6)this).a == null))
			{
				_callback.bt();
			}
		}

		public override void cs(int deliverytype)
		{
			if ((_callback != null && ((ipw61b6)this).a == null))
			{
				_callback.bs();
			}
		}

		public override void de(ipw61bn error)
		{
			if ((_callback != null))
			{
				// Passes the error's b() and da() values on to the callback.
				_callback.bu(error.b(), error.da());
			}
		}

		public override void cv(ipw61s host, ipw61s port, ipw61s reftype, ipw61s refurl, ipw61s refhost, bool accept)
		{
			if ((_callback != null && ((ipw61b6)this).a == null))
			{
				_callback.bs(host, port, reftype, refurl, refhost, accept);
			}
		}

		public void hr(ipw61s first, ipw61s second)
		{
			if ((_callback != null && ((ipw61b6)this).a == null))
			{
				_callback.bt(first, second);
			}
		}

		public override void cu(ipw61s serverCertEncoded, bool[] accept)
		{
			if ((_callback != null))
			{
				_callback.bs(serverCertEncoded, accept);
			}
		}

		public override void cw(ipw61s message, int level, ipw61s host)
		{
			if ((_callback != null))
			{
				_callback.bt(message, level, host);
			}
		}

		/// <summary>
		/// Virtual, so a subclass can intercept the six values before they reach the callback.
		/// </summary>
		public virtual void j9(ipw61s resourcename, ipw61s resourcetype, ipw61s status, ipw61s resourcevalue, ipw61s valuetype, ipw61s owner)
		{
			if ((_callback != null && ((ipw61b6)this).a == null))
			{
				_callback.bs(resourcename, resourcetype, status, resourcevalue, valuetype, owner);
			}
		}

		static ipw61az()
		{
			_request_prefix = ipw61s.e("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
			// The propfind and propertyupdate openers lack their closing ">" so formatAttributes
			// output can be inserted before it.
			_propfind_start = ipw61s.e("<D:propfind xmlns:D=\"DAV:\"");
			_request_end = ipw61s.e("</D:propfind>");
			_update_start = ipw61s.e("<D:propertyupdate xmlns:D=\"DAV:\"");
			_update_end = ipw61s.e("</D:propertyupdate>"); 
			_prop_start = ipw61s.e("<D:prop>");
			_prop_end = ipw61s.e("</D:prop>");
			_lockinfo_start = ipw61s.e("<D:lockinfo xmlns:D=\"DAV:\">");
			_lockinfo_end = ipw61s.e("</D:lockinfo>");
			_lockscope_start = ipw61s.e("<D:lockscope>");
			_lockscope_end = ipw61s.e("</D:lockscope>");
			_locktype_start = ipw61s.e("<D:locktype>");
			_locktype_end = ipw61s.e("</D:locktype>");
			_owner_start = ipw61s.e("<D:owner>");
			_owner_end = ipw61s.e("</D:owner>");
			_href_start = ipw61s.e("<D:href>");
			_href_end = ipw61s.e("</D:href>");
			_propname = ipw61s.e("<D:propname/>");
			_allprop = ipw61s.e("<D:allprop/>");
			_exclusive = ipw61s.e("exclusive");
			_shared = ipw61s.e("shared");
			_write = ipw61s.e("write");
			
			_operation_start = new ipw61s[]{ipw61s.e("<D:set>"),ipw61s.e("<D:set>"),ipw61s.e("<D:remove>")};
			_operation_end = new ipw61s[] {ipw61s.e("</D:set>"),ipw61s.e("</D:set>"),ipw61s.e("</D:remove>")};
		}
	}
}
