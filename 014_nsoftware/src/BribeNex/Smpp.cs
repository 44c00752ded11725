using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.BribeNex {
	using System;
	using System.ComponentModel;
	using System.Runtime.CompilerServices;
	

	/// <summary>The Smpp control enables you to send text messages to SME's via SMPP.</summary>
	/// <remarks>
	/// <p>Smpp simplifies sending text message to a SMPP message service center.  Although many advanced
	/// options in SMPP are available, this control greatly simplifies     typical uses for sending messages.</p>
	/// <p>To send a message, first set <see cref="Smpp.UserId"/>, <see cref="Smpp.Password"/>, 
	/// <see cref="Smpp.SMPPServer"/>, and <see cref="Smpp.SMPPPort"/> to place a connection.
	/// Use <see cref="Smpp.Recipient"/> to set the recipient of the message.</p>
	/// <p>Finally you can send the message using <see cref="Smpp.SendMessage"/>.</p>
	/// </remarks>
	public class Smpp : System.ComponentModel.Component, nsoftware.core.ipw61eq {
 		private static object GetHttpContextBase() {
			object context = null; // return null
			return context;
		}
		
		private static object GetHttpContext() {
			try {
				// Any exception from the base lookup is swallowed and treated as no context.
				return GetHttpContextBase();
			}
			catch {
				return null;
			}
		}

		private static bool FromLocalHostBase() {
			bool retval = false;
			return retval;
		}
		/// <summary>
		/// Failures are reported as false rather than thrown.
		/// </summary>
		private static bool FromLocalHost() {
			try {
				return FromLocalHostBase();
			}
			catch {
			}
			return false;
		}
		

        /// <summary>
        /// Core engine that all properties and methods delegate to; every indexer shares this same
        /// instance.
        /// </summary>
        internal nsoftware.core.ipw61eo obj;



		public Smpp() : this((System.ComponentModel.IContainer)null) { }

		public Smpp(System.ComponentModel.IContainer container) : this(container, null) { }

        public Smpp(string initstr) : this(null,initstr) { }

		public Smpp(System.ComponentModel.IContainer container, string initstr) {
			if (container != null) container.Add(this);
			string s = initstr;

            try {
                // The component passes itself twice, once as owner and once as event sink, so
                // engine callbacks arrive through the ipw61eq members below.
                obj = new nsoftware.core.ipw61eo(this, this);
                // Indexers must be built after obj exists because they capture it at construction.
                RecipientAddress			= new RecipientAddressIndexer(obj);
                RecipientType			= new RecipientTypeIndexer(obj);

				// Defaults are pushed into the engine so they match the DefaultValue attributes,
				// for example port 2775 and a 60 second timeout.
				obj.br(ipw61s.e( ""));
				obj.bn(ipw61s.e( ""));
				obj.dr(0);
				obj.dt(0);
				obj.bm(ipw61s.e( ""));
				obj.x(ipw61s.e( ""));
				obj.c1(0);
				obj.v(ipw61s.e( ""));
				obj.w(ipw61s.e( ""));
				obj.c2(0);
				obj.c8(2775);
				obj.t(ipw61s.e( ""));
				obj.cx(0);
				obj.p(ipw61s.e( ""));
				obj.a2(60);
				obj.r(ipw61s.e( ""));
            } catch (nsoftware.core.ipw61bn) {
            }

			// A null init string is passed on as an empty string.
			if (s != null) {
                ipw61c8.checkLicense(71,typeof(Smpp),s); //licdata here
			} else {
                ipw61c8.checkLicense(71,typeof(Smpp),""); //licdata here
			}
		}

		private void MyDispose() {
            obj.Dispose();
		}
		/// <summary>
		/// The finally block makes sure base disposal still runs when engine disposal throws.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try {
				MyDispose();
			}
			finally {
				base.Dispose(disposing);
			}
		}

		
		
		#region Property License and About 

		/// <summary>
		/// Held for license access but not read by the members here.
		/// </summary>
		private static readonly object licenseManagerLock = new object();

        /// <summary>
        /// Always returns empty and ignores sets, so a designer can show the property without
        /// effect.
        /// </summary>
        public string About {
			get { return ""; }
			set { }
		}
		
		#endregion
		
		
		#region Events

		public delegate void OnConnectedHandler(object sender, SmppConnectedEventArgs e);
		private Smpp.OnConnectedHandler mONConnected;
		public event OnConnectedHandler OnConnected {
			// Synchronized add and remove keep concurrent subscription changes from losing
			// handlers.
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			add { mONConnected += value; }
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			remove { mONConnected -= value; }
		}
		public delegate void OnConnectionStatusHandler(object sender, SmppConnectionStatusEventArgs e);
		private Smpp.OnConnectionStatusHandler mONConnectionStatus;
		public event OnConnectionStatusHandler OnConnectionStatus {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			add { mONConnectionStatus += value; }
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			remove { mONConnectionStatus -= value; }
		}
		public delegate void OnDisconnectedHandler(object sender, SmppDisconnectedEventArgs e);
		private Smpp.OnDisconnectedHandler mONDisconnected;
		public event OnDisconnectedHandler OnDisconnected {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			add { mONDisconnected += value; }
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			remove { mONDisconnected -= value; }
		}
		public delegate void OnErrorHandler(object sender, SmppErrorEventArgs e);
		private Smpp.OnErrorHandler mONError;
		public event OnErrorHandler OnError {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			add { mONError += value; }
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			remove { mONError -= value; }
		}
		public delegate void OnPITrailHandler(object sender, SmppPITrailEventArgs e);
		private Smpp.OnPITrailHandler mONPITrail;
		public event OnPITrailHandler OnPITrail {
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			add { mONPITrail += value; }
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			remove { mONPITrail -= value; }
		}
 

		/// <summary>
		/// Engine callback for a finished connect attempt, raised whether or not it succeeded.
		/// </summary>
		void nsoftware.core.ipw61eq.ba(int statusCode, ipw61s description) {
			// With no subscriber no args object is built and nothing is raised.
			if (mONConnected != null) {
                SmppConnectedEventArgs e = new SmppConnectedEventArgs();
				e._StatusCode = (int)statusCode;
				e._Description = ipw61s.c(description);
				try {
					mONConnected(this, e);
				}
				catch(Exception ex) {
					// A handler exception is wrapped and rethrown into the engine unless the
					// engine's hh() check says to suppress it.
					nsoftware.core.ipw61bn bne = new ipw61bn(ex);
					if (!obj.hh()) throw bne;
				}
			}
		}


		/// <summary>
		/// This overload has an extra event string and routes to OnConnectionStatus rather than
		/// OnConnected.
		/// </summary>
		void nsoftware.core.ipw61eq.ba(ipw61s connectionEvent, int statusCode, ipw61s description) {
			if (mONConnectionStatus != null) {
                SmppConnectionStatusEventArgs e = new SmppConnectionStatusEventArgs();
				e._ConnectionEvent = ipw61s.c(connectionEvent);
				e._StatusCode = (int)statusCode;
				e._Description = ipw61s.c(description);
				try {
					mONConnectionStatus(this, e);
				}
				catch(Exception ex) {
					nsoftware.core.ipw61bn bne = new ipw61bn(ex);
					if (!obj.hh()) throw bne;
				}
			}
		}


		/// <summary>
		/// Engine callback for logoff; handler failures follow the same wrap and rethrow rule as
		/// the other events.
		/// </summary>
		void nsoftware.core.ipw61eq.bb(int statusCode, ipw61s description) {
			if (mONDisconnected != null) {
                SmppDisconnectedEventArgs e = new SmppDisconnectedEventArgs();
				e._StatusCode = (int)statusCode;
				e._Description = ipw61s.c(description);
				try {
					mONDisconnected(this, e);
				}
				catch(Exception ex) {
					nsoftware.core.ipw61bn bne = new ipw61bn(ex);
					if (!obj.hh()) throw bne;
				}
			}
		}


		/// <summary>
		/// Raises OnError for error details reported during delivery and status checks.
		/// </summary>
		private void FireError(int errorCode, ipw61s description) {
			if (mONError != null) {
                SmppErrorEventArgs e = new SmppErrorEventArgs();
				e._ErrorCode = (int)errorCode;
				e._Description = ipw61s.c(description);
				try {
					mONError(this, e);
				}
				catch(Exception ex) {
					nsoftware.core.ipw61bn bne = new ipw61bn(ex);
					if (!obj.hh()) throw bne;
				}
			}
		}


		/// <summary>
		/// Raised for each command or response exchanged; direction is 0 for outbound and 1 for
		/// inbound.
		/// </summary>
		void nsoftware.core.ipw61eq.ba(int direction, byte[] PDU) {
			if (mONPITrail != null) {
                SmppPITrailEventArgs e = new SmppPITrailEventArgs();
				e._Direction = (int)direction;
				e._PDUB = (byte[])PDU;
				try {
					mONPITrail(this, e);
				}
				catch(Exception ex) {
					nsoftware.core.ipw61bn bne = new ipw61bn(ex);
					if (!obj.hh()) throw bne;
				}
			}
		}


		#endregion
        
		
		#region Properties
		
        /// <summary> True if the connection to the SMPP service center is established; otherwise, false.  </summary>
        [DefaultValue(false)]
        public bool Connected {
        	get { 

                // Read live from the engine on each access rather than cached.
                return (bool) (obj.f5());
                
			}
		}

        /// <summary> The host name or IP address of the firewall (optional).  </summary>
        [DefaultValue("")]
        public string FirewallHost {
        	get { 

                return ipw61s.c(obj.gz());
                
			}
			set { 

                // Each setter turns engine exceptions into BribeNexSmppException so callers catch a
                // single type.
                try {
                    obj.br(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> A password if authentication is to be used for the firewall.  </summary>
        [DefaultValue("")]
        public string FirewallPassword {
        	get { 

                return ipw61s.c(obj.g6());
                
			}
			set { 

                try {
                    obj.bn(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The TCP port for the firewall.  </summary>
        [DefaultValue(0)]
        public int FirewallPort {
        	get { 

                return (int) (obj.g3());
                
			}
			set { 

                try {
                    obj.dr(value);
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The type of firewall to connect through.  </summary>
        [DefaultValue(0)]
        public SmppFirewallTypes FirewallType {
        	get { 

                return (SmppFirewallTypes) (obj.g9());
                
			}
			set { 

                try {
                    obj.dt((int)value);
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> A user name if authentication is to be used for the firewall.  </summary>
        [DefaultValue("")]
        public string FirewallUser {
        	get { 

                return ipw61s.c(obj.gp());
                
			}
			set { 

                try {
                    obj.bm(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The specified message expiration, which defines the valid period of the message.  </summary>
        [DefaultValue("")]
        public string MessageExpiration {
        	get { 

                return ipw61s.c(obj.et());
                
			}
			set { 

                try {
                    obj.x(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The message ID, which uniquely identifies an SMPP message.  </summary>
        [DefaultValue("")]
        public string MessageId {
        	get { 

                // Read only; set by the engine after a send, and later used for cancel, replace
                // and status checks.
                return ipw61s.c(obj.ed());
                
			}
		}

        /// <summary> The priority level of the SMPP message.  </summary>
        [DefaultValue(0)]
        public SmppMessagePriorities MessagePriority {
        	get { 

                return (SmppMessagePriorities) (obj.ey());
                
			}
			set { 

                try {
                    obj.c1((int)value);
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> A password for authentication at the SMPP server to establish a data communication transaction.  </summary>
        [DefaultValue("")]
        public string Password {
        	get { 

                return ipw61s.c(obj.ez());
                
			}
			set { 

                try {
                    obj.v(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The address of the SMPP message recipient (mobile station). This property can be used to specify one recipient.  </summary>
        /// <remarks>
        /// <p>This property can be used to specify one recipient.  If there are multiple recipients, the individual
        /// addresses can be set in the <see cref="Smpp.RecipientAddress"/> property (along with the
        /// address type in <see cref="Smpp.RecipientType"/>).</p>
        /// <p>The <see cref="Smpp.RecipientCount"/> property must also be set to the total number
        /// of multiple recipients before making the connection.</p>
        /// </remarks>
        [DefaultValue("")]
        public string Recipient {
        	get { 

                return ipw61s.c(obj.eh());
                
			}
			// For a single recipient; several recipients go through RecipientAddress and
			// RecipientType.
			set { 

                try {
                    obj.o(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

		/// <summary>
        /// The address of recipient {mobile station} at the given index.
        /// </summary>
        public class RecipientAddressIndexer {
            private nsoftware.core.ipw61eo obj;
            internal RecipientAddressIndexer(object obj) {
                this.obj = (nsoftware.core.ipw61eo)obj;
            }


		
            /// <summary>
            /// The index is passed to the engine unchecked, and an out of range index surfaces as
            /// BribeNexSmppException.
            /// </summary>
            public string this[int index]  {
        	    get { 

                try {
                    string s = ipw61s.c(obj.c5(index));
                    return s;
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			    }
			    set { 

                try {
                    obj.h9(index, ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			    }
		    }
        }

        private RecipientAddressIndexer _RecipientAddress;

        /// <summary>
        /// The address of recipient {mobile station} at the given index.
        /// </summary>
        public RecipientAddressIndexer RecipientAddress {
            get { 
                return _RecipientAddress;
            }
            // Replacing the indexer detaches it from this component's engine.
            set { 
                _RecipientAddress = value; 
            }
        }

        /// <summary> The number of recipients in the message.  </summary>
        /// <remarks>
        /// <p>This property must be set to the total number of recipients before making the connection.</p>
        /// </remarks>
        [DefaultValue(0)]
        public int RecipientCount {
        	get { 

                return (int) (obj.eo());
                
			}
			// Set the total count before connecting; the indexed slots depend on it.
			set { 

                try {
                    obj.cw(value);
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

		/// <summary>
        /// The types of the recipient addresses.
        /// </summary>
        public class RecipientTypeIndexer {
            private nsoftware.core.ipw61eo obj;
            internal RecipientTypeIndexer(object obj) {
                this.obj = (nsoftware.core.ipw61eo)obj;
            }


		
            /// <summary>
            /// Stores the enum as its integer value in the engine.
            /// </summary>
            public SmppRecipientTypes this[int index]  {
        	    get { 

                try {
                    return (SmppRecipientTypes) (obj.cv(index));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			    }
			    set { 

                try {
                    obj.hk(index, (int)value);
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			    }
		    }
        }

        private RecipientTypeIndexer _RecipientType;

        /// <summary>
        /// The types of the recipient addresses.
        /// </summary>
        public RecipientTypeIndexer RecipientType {
            get { 
                return _RecipientType;
            }
            set { 
                _RecipientType = value; 
            }
        }

        /// <summary> The specified time for the message delivery in the SMPP server.  </summary>
        /// <remarks>
        /// <p>This property is used to make delivery of the message at a specified time, or after elapsing a specified
        /// period in the SMPP server.  </p>
        /// </remarks>
        [DefaultValue("")]
        public string ScheduledDelivery {
        	get { 

                return ipw61s.c(obj.ew());
                
			}
			set { 

                try {
                    obj.w(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The SMPP service type associated with the recipient address.  </summary>
        [DefaultValue(0)]
        public SmppServiceTypes ServiceType {
        	get { 

                return (SmppServiceTypes) (obj.eg());
                
			}
			set { 

                try {
                    obj.c2((int)value);
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The TCP port on which the SMPP server accepts connections from clients.  </summary>
        [DefaultValue(2775)]
        public int SMPPPort {
        	get { 

                return (int) (obj.er());
                
			}
			set { 

                try {
                    obj.c8(value);
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The name or IP address of the SMPP server (the service center, typically).  </summary>
        [DefaultValue("")]
        public string SMPPServer {
        	get { 

                return ipw61s.c(obj.eq());
                
			}
			set { 

                try {
                    obj.t(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The supported SMPP version.  </summary>
        [DefaultValue(0)]
        public SmppSMPPVersions SMPPVersion {
        	get { 

                return (SmppSMPPVersions) (obj.ek());
                
			}
			set { 

                try {
                    obj.cx((int)value);
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The type of the host system.  </summary>
        [DefaultValue("")]
        public string SystemType {
        	get { 

                return ipw61s.c(obj.es());
                
			}
			set { 

                try {
                    obj.p(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> A timeout for operations of this control, in seconds.  </summary>
        [DefaultValue(60)]
        public int Timeout {
        	get { 

                return (int) (obj.ab());
                
			}
			set { 

                try {
                    // Given in seconds; the default is 60.
                    obj.a2(value);
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

        /// <summary> The user identifier for authentication at the SMPP server to establish a data communication transaction.  </summary>
        [DefaultValue("")]
        public string UserId {
        	get { 

                return ipw61s.c(obj.e3());
                
			}
			set { 

                try {
                    obj.r(ipw61s.e(value));
                } catch (nsoftware.core.ipw61bn ipw61bne) {
                	throw new BribeNexSmppException(ipw61bne);
                }
			}
		}

         
      
        /// <summary>
        ///  Sets or retrieves a configuration setting.
        /// </summary>
        /// <remarks>
        ///  Smpp is based on an internal component, which exposes a set of user-configurable
        ///  properties at run-time. This method provides access to the underlying component's
        ///  run-time configuration properties.
        /// </remarks>
        public string Config(string configurationString) { 

            // The engine handles both get and set forms of the setting string and returns its
            // result as text.
            try {
                return ipw61s.c(obj.bt(ipw61s.e(configurationString)));			 
            } catch(nsoftware.core.ipw61bn ipw61bne) {
            	throw new BribeNexSmppException(ipw61bne);
            }
        }

		/// <summary>
        ///  Adds a recipient to the list of recipients.
        /// </summary>
        /// <remarks>
        ///  This method is used to add a recipient to the end of the list of recipients.
        /// </remarks>
        public void AddRecipient(int recipientType, string recipientAddress) { 
						
			try {
				// Appends to the end of the recipient list, so existing entries keep their
				// indexes.
				obj.h8(recipientType, ipw61s.e(recipientAddress));

			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }

		/// <summary>
        ///  Cancels the specified SMPP message in the SMPP service center.
        /// </summary>
        /// <remarks>
        ///  This method can be used to cancel only those messages that are not yet delivered to the recipient.  The
        ///  <see cref="Smpp.Connect"/> method must be called first before calling this method.
        /// </remarks>
        public void CancelMessage(string messageId) { 
						
			try {
				// Works only on messages not yet delivered and needs an open connection from
				// Connect.
				obj.y(ipw61s.e(messageId));

			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }

		/// <summary>
        ///  Checks for the validity of the connection.
        /// </summary>
        /// <remarks>
        ///  This method can be used to verify the validity of the connection.  The <see cref="Smpp.Connect"/> method
        ///  must be called before calling this method.
        /// </remarks>
        public void CheckLink() { 
						
			try {
				obj.el();

			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }

		/// <summary>
        ///  Checks the status of the specified message.
        /// </summary>
        /// <remarks>
        ///  This method is used to check the status of the message with the specified message id.  The <see cref="Smpp.Connect"/>
        ///  method must be called before calling this method.  Additional error information is reported through
        ///  the <see cref="Smpp.OnError"/> event.
        /// </remarks>
        public string CheckMessage(string messageId) { 
						
			try {
				// Requires a prior Connect; extra error detail arrives through OnError.
				return ipw61s.c(obj.u(ipw61s.e(messageId)));

			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }

		/// <summary>
        ///  Connects to a SMPP service center (SMSC).
        /// </summary>
        /// <remarks>
        ///  Connecting first allows multiple messages to be sent using <see cref="Smpp.SendMessage"/> before
        ///  disconnecting from the service center using the <see cref="Smpp.Disconnect"/> method.
        /// </remarks>
        public void Connect(string userId, string password) { 
						
			try {
				// The arguments are passed here directly; the UserId and Password properties are
				// not used by this call.
				obj.hn(ipw61s.e(userId), ipw61s.e(password));

			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }

		/// <summary>
        ///  Disconnects from a SMPP service center (SMSC).
        /// </summary>
        public void Disconnect() { 
						
			try {
				obj.e2();

			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }

		/// <summary>
        ///  Replaces the specified SMPP message in the SMPP service center.
        /// </summary>
        /// <remarks>
        ///  This method can be used to replace only those messages that are not yet delivered to the recipient.  The
        ///  <see cref="Smpp.Connect"/> method must be called first before calling this method.
        /// </remarks>
        public void ReplaceMessage(string messageId, string newMessage) { 

            try {
                obj.ho(ipw61s.e(messageId), ipw61s.e(newMessage));
			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }

		/// <summary>
        ///  Sends the specified command to the service center.
        /// </summary>
        /// <remarks>
        ///  This method can be used to send additional commands to the service center, given a command id and
        ///  the payload of the command.
        /// </remarks>
        public byte[] SendCommand(int commandId, byte[] payload) { 

            try {
                // Payload bytes go to the engine as given; the reply is returned raw.
                return obj.h5(commandId, payload);
			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }

		/// <summary>
        ///  Sends the specified data (PDU) to the service center.
        /// </summary>
        /// <remarks>
        ///  This method can be used to send arbitrary SMPP Protocol Data Unit (PDU) messages to the service center.
        /// </remarks>
        public string SendData(byte[] data) { 

            try {
                return ipw61s.c(obj.dz(data));
			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }

		/// <summary>
        ///  Sends the specified message to the recipient(s).
        /// </summary>
        /// <remarks>
        ///  This method is used to send a text message to the recipient(s).  A typical sequence of calls to send
        ///  a message is:
        ///  <pre>
        ///  Smpp1.UserId = "Username";
        ///  Smpp1.Password = "Password";
        ///  Smpp1.SMPPServer = "SMPP_Server";
        ///  Smpp1.SMPPPort = 2775;
        ///  Smpp1.Recipient = "123-456-7890";
        ///  Smpp1.SendMessage("Long live peace on earth!");
        ///  </pre>
        ///  
        ///  The message ID of the stored message can be obtained using <see cref="Smpp.MessageId"/>.
        ///  Methods such as <see cref="Smpp.CancelMessage"/> or <see cref="Smpp.ReplaceMessage"/> can be
        ///  used to delete or replace a message that is still queued at the service center and not delivered.
        /// </remarks>
        public string SendMessage(string message) { 
						
			try {
				// Returns the engine's result for the send, and MessageId is updated for later
				// cancel or replace.
				return ipw61s.c(obj.s(ipw61s.e(message)));

			} catch(nsoftware.core.ipw61bn ipw61bne) {
      			throw new BribeNexSmppException(ipw61bne);
			}
        }
 

        #endregion        
	}
}
