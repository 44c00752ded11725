/*
 * Drives an IMAP client session over one socket. Connect resolves the host, opens the socket (with
 * TLS from the start in Ssl mode), reads the greeting, checks capabilities and upgrades through
 * STARTTLS when asked. Operations build their command text from the protocol-state object held in
 * imap and run it through the shared CommandProcessor, often with a handler object that collects
 * the response. imap is replaced after Login, Select, Close and Logout return, while State follows
 * the socket and raises ConnectionChanged. Message content is fetched in 128 KiB partial chunks,
 * and the processor's trace data is re-raised through DataTrace.
 */
using Evvelio.Net.Mail.Encoding;
using Evvelio.Net.Security.Ssl;
using Evvelio.Util;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace Evvelio.Net.Mail.Imap
{
	public class ImapClient
	{
		/// <summary>
		/// Fetch items requested for each message in ListMessages(MessageSequence), giving flags,
		/// arrival date, size, envelope and body structure.
		/// </summary>
		const string DEFINE_FULL = "(FLAGS INTERNALDATE RFC822.SIZE ENVELOPE BODY)";
		/// <summary>
		/// Size of each partial fetch in DownloadSection: 131072 bytes.
		/// </summary>
		const int MESSAGE_DOWNLOAD_CHUNK = (1024 * 128);

		public event OnConnectionChanged ConnectionChanged;
		public event OnDataTrace DataTrace;

		Connection con;
		/// <summary>
		/// Protocol-state object that formats every command string. ChangeImapState replaces it,
		/// and it is null until the greeting has been handled and again after Disconnect.
		/// </summary>
		ServerState imap;

		CommandProcessor processor;

		/// <summary>
		/// Capability bits from the last CAPABILITY response. Connect and StartTLS test them.
		/// </summary>
		Capability.Caps serverCaps;

		public ImapClient()
		{
			con = null;
			imap = null;

			State = ConnectionState.Idle;
			
			serverCaps = Capability.Caps.None;
			
			// The command-level mode starts off. Operations that take UIDMode pass it to Fetch,
			// Copy, Store and Search.
			UIDMode = false;
		}

		public ImapClient(bool uidMode) : this()
		{
			UIDMode = uidMode;
		}

		public bool UIDMode { get; set; }

		public ConnectionState State { get; private set; }

		public ServerInfo Host { get; set; }

		public void Login(string username, string password)
		{
			CheckConnectionState();

			processor.Execute(imap.Login(username, password));
			
			// The state object moves on only after Execute returns, so a login that throws leaves
			// the client in its earlier state.
			ChangeImapState(ImapState.Authenticated);
		}

		public void Logout()
		{
			CheckConnectionState();

			Logout bye = new Logout();

			// The Logout handler gets the server's reply. Afterwards the protocol state drops back
			// to Connected, but State stays Connected because the socket is not closed here.
			processor.Execute(bye, imap.Logout());
			
			ChangeImapState(ImapState.Connected);
		}

		public void Noop()
		{
			CheckConnectionState();

			processor.Execute(imap.Noop());
		}

		public void Connect()
		{
			// Only an Idle client may connect. Disconnect is what returns State to Idle.
			if (State != ConnectionState.Idle)
				ThrowHelper.Connection("already connected.");

			SecureSocket s = ConnectToServer(Host);
        	try
            {
            	// Connection and STARTTLS both use this stream, so a later upgrade switches the
            	// traffic of the existing Connection to TLS in place.
            	SecureNetworkStream stream = new SecureNetworkStream(s, true);
            	con = new Connection(stream);
                
                processor = new CommandProcessor(con);
                // The handler is attached before any command runs, so the CAPABILITY and STARTTLS
                // exchanges below are traced too.
                processor.DataTrace += processor_DataTrace;
                
                // we assume we can be at most in Authenticated state right now
                switch (con.GreetingState)
                {
                	// A BYE greeting leaves State Idle, so the catch block below does not call
                	// Disconnect for it.
                	case Connection.Greeting.Bye:
                        ThrowHelper.Connection("refused.");
                        break;
                
                    case Connection.Greeting.Ok:
                        ChangeImapState(ImapState.Connected);
                        OnConnectionChanged(ConnectionState.Connected);
                        break;
                
                    case Connection.Greeting.Preauth:
                        ChangeImapState(ImapState.Authenticated);                                
                        OnConnectionChanged(ConnectionState.Connected);
                        break;
                }

                // Capabilities are read only after a protocol state has been set, because
                // RefreshCaps needs imap to build the command.
                RefreshCaps();

                if ((serverCaps & Capability.Caps.IMAP4Rev1) != Capability.Caps.IMAP4Rev1)
                    ThrowHelper.Connection("IMAP4Rev1 capability missing.");

                // Ok and Preauth both set State to Connected, so the upgrade runs whenever the
                // host asks for STARTTLS. It happens after the capability check, which STARTTLS
                // relies on.
                if (State == ConnectionState.Connected && Host.Security == ServerInfo.SecurityMode.STARTTLS)
                    StartTLS(stream);
          	}	
            catch (Exception e)
            {
            	// Any failure after the greeting tears the session down again, so a later Connect
            	// finds the client Idle.
            	if (State != ConnectionState.Idle)
                	Disconnect();
                ThrowHelper.Connection("could not connect.", e);
            }
		}

		/// <summary>
		/// Passes on the processor's trace events with this client as the sender.
		/// </summary>
		private void processor_DataTrace(object sender, DataTraceEventArgs args)
		{
			if (DataTrace != null)
				DataTrace(this, args);
		}
	
		public void Disconnect()
		{
			CheckConnectionState();

			// The state object is dropped first, so later commands find no protocol state even if
			// closing the connection fails.
			if (imap != null)
				imap = null;
			
			try
			{
				if (con != null)
				{
					con.Close();
					con = null;
					// State returns to Idle only when a connection object existed and closed
					// without error.
					OnConnectionChanged(ConnectionState.Idle);
				}
			}
			catch(Exception e)
			{
				ThrowHelper.Connection("failed to disconnect.", e);
            }
		}

		void CheckConnectionState()
		{
			if (State == ConnectionState.Idle)
				ThrowHelper.Connection("not connected.");
		}
		
		/// <summary>
		/// Maps the state to a new command-formatting object. Nothing else keeps the state, so
		/// whichever object sits in imap decides which commands can be built.
		/// </summary>
		void ChangeImapState(ImapState state)
		{
			if (imap != null)
				imap = null;
			
			switch (state)
			{
				case ImapState.Connected:
					imap = new ConnectedState();
					break;
				case ImapState.Authenticated:
					imap = new AuthenticatedState();
					break;
				case ImapState.Selected:
					imap = new SelectedState();
					break;
			}
		}

		/// <summary>
		/// Raises ConnectionChanged only on a real change, so setting the same state twice fires
		/// nothing.
		/// </summary>
		void OnConnectionChanged(ConnectionState state)
		{
			if (State != state)
			{
				State = state;
				
				if (ConnectionChanged != null)
					ConnectionChanged(this, new ConnectionChangeEventArgs { State = State });
			}
		}

        void RefreshCaps()
        {
            // Cleared first so that a failed CAPABILITY command leaves no stale bits behind.
            serverCaps = Capability.Caps.None;
        
            Capability cap = new Capability();
            processor.Execute(cap, imap.Capability());
            serverCaps = cap.Capabilities;
        }

        /// <summary>
        /// Sends STARTTLS and then renegotiates the already open stream as TLS1. The command must
        /// succeed before the handshake starts, or the server would not expect it.
        /// </summary>
        void StartTLS(SecureNetworkStream stream)
        {
			if (stream == null)
				ThrowHelper.ArgumentNull("stream");

            if ((serverCaps & Capability.Caps.STARTTLS) != Capability.Caps.STARTTLS)
                ThrowHelper.Connection("STARTTLS capability missing.");

            processor.Execute(imap.StartTLS());

			// No CommonName is set here, unlike the options built in ConnectToServer.
			SecurityOptions options = new SecurityOptions(SecureProtocol.TLS1);
			
			stream.ChangeSecurityProtocol(options);
        }

        SecureSocket ConnectToServer(ServerInfo info)
		{ 
			if (info == null)
				ThrowHelper.ArgumentNull("info");

			try
			{
				// Reads Host rather than info; Connect passes Host, so both are the same object
				// there.
				IPHostEntry h = Dns.GetHostEntry(Host.Host);
			
				SecureProtocol sp = SecureProtocol.None;
			
				// Ssl mode means TLS from the first byte. STARTTLS mode opens a plain socket and
				// upgrades later in Connect.
				if (Host.Security == ServerInfo.SecurityMode.Ssl)
					sp = SecureProtocol.TLS1;
			
				SecurityOptions so = new SecurityOptions(sp);
				so.CommonName = Host.Host;
                
                // Only the first IPv4 address of the DNS result is tried, and no other address is
                // tried when the connect fails.
                IPAddress add = Tools.GetFirstIPv4Address(h.AddressList);

				SecureSocket ss = new SecureSocket(add.AddressFamily, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp, so);
			
				IPEndPoint endpoint = new IPEndPoint(add, Host.Port);
			
				ss.Connect(endpoint);
			
				return ss;
			}
			catch (Exception e)
			{
				ThrowHelper.Connection("could not create socket.", e);
				// The return only satisfies the compiler, because the helper call above does not
				// return a value.
				return null;
			}			
		}

		/// <summary>
		/// Walks the body structure depth first. The decoded text of each plain-text part is
		/// appended in tree order with no separator, and a plain-text part's own children are
		/// visited too.
		/// </summary>
		void GetSectionText(int sequenceNumber, BodyStructure part, StringBuilder data)
		{
			if (part.IsPlainText)
			{
				using (MemoryStream ms = new MemoryStream())
				{
					DownloadSection(sequenceNumber, part.SectionId, ms);

					Mime m = new Mime(part.Encoding);
					// GetBuffer may return more bytes than were written, so only ms.Length bytes
					// are decoded.
					string str = m.Decode(ms.GetBuffer(), (int)ms.Length, part.Charset);
					data.Append(str);	
				}
			}
			
			foreach (BodyStructure s in part.Parts)
				GetSectionText(sequenceNumber, s, data);
		}

		/// <summary>
		/// Fetches one body section as a series of partial FETCHes of MESSAGE_DOWNLOAD_CHUNK bytes
		/// each, writing every chunk to stream. It stops only when a fetch returns 0 bytes. For a
		/// 300000-byte section, the fetches at offsets 0, 131072 and 262144 return 131072, 131072
		/// and 37856 bytes. A fourth fetch at 300000 then returns 0 and the loop ends.
		/// </summary>
		void DownloadSection(int sequenceNumber, string section, Stream stream)
		{
			long offset = 0;
			
			// Starts at 1 only so that the loop runs at least once.
			long transfered = 1;
			
			while (transfered > 0)
			{
				MessageRetriever mr = new MessageRetriever(stream);

				// An empty section gives BODY[]<offset.size>, which is the whole raw message.
				string q = string.Format("BODY[{0}]<{1}.{2}>", section, offset, MESSAGE_DOWNLOAD_CHUNK);
			
				processor.Execute(mr, imap.Fetch(sequenceNumber.ToString(), q, UIDMode));
				
				transfered = mr.BytesTransfered;
				
				offset += mr.BytesTransfered;
			}
			
			stream.Flush();
		}

		/// <summary>
		/// Returns the concatenated text of all plain-text parts of the message. This needs
		/// message.Body, the parsed body structure, to be present.
		/// </summary>
		public string GetMessageBody(MessageInfo message)
		{
			CheckConnectionState();

			if (message == null)
				ThrowHelper.ArgumentNull("message");

			StringBuilder str = new StringBuilder();
			GetSectionText(message.SequenceNumber, message.Body, str);
			return str.ToString();
		}

		public void DownloadMessage(MessageInfo message, string file)
		{
			CheckConnectionState();

			if (message == null)
				ThrowHelper.ArgumentNull("message");

			if (string.IsNullOrEmpty(file))
				ThrowHelper.ArgumentNullOrEmpty("file");

			// FileMode.Create overwrites an existing file. The whole message is written as
			// fetched, without decoding.
			using (FileStream destination = new FileStream (file, FileMode.Create, FileAccess.Write))
			{
				DownloadSection(message.SequenceNumber, "", destination);
				destination.Close();
			}
		}

		public void DownloadMessageAttachement(MessageInfo message, int attachementIndex, string file)
		{
			CheckConnectionState();

			if (message == null)
				ThrowHelper.ArgumentNull("message");

			if (string.IsNullOrEmpty(file))
				ThrowHelper.ArgumentNullOrEmpty("file");

			// The index must lie inside message.Attachements. An empty list rejects every index.
			if (attachementIndex < 0 || attachementIndex >= message.Attachements.Count)
				ThrowHelper.ArgumentOutOfRange("attachmenetIndex");

			MessageAttachment att = message.Attachements[attachementIndex] as MessageAttachment;
			
			// A path with no file name part, such as one ending in a separator, is treated as a
			// folder. The attachment's own file name is then used inside it.
			if (string.IsNullOrEmpty(Path.GetFileName(file)))
			{
				string folder = Path.GetFullPath(file);
				if (!folder.EndsWith(Path.DirectorySeparatorChar.ToString()))
					folder += Path.DirectorySeparatorChar;

				// Only the name part of att.Filename is kept. The full path must still start with
				// the folder and be longer than it, so a stored name such as "..\x.txt" becomes
				// "x.txt" inside the folder. An empty stored name, which would resolve to the
				// folder itself, is rejected.
				string target = Path.GetFullPath(Path.Combine(file, Path.GetFileName(att.Filename)));
				if (!target.StartsWith(folder, StringComparison.OrdinalIgnoreCase) || target.Length == folder.Length)
					ThrowHelper.Argument("file");

				file = target;
			}
			
			// The decoder is chosen from the attachment's transfer encoding, such as base64,
			// rather than from the body part's Encoding used for text.
			Mime m = new Mime(att.ContentTransferEncoding);
			
			// Latin-1 turns each byte into one char and back, so the decoded bytes reach the file unchanged.
			using(StreamWriter sw = new StreamWriter(new FileStream(file, FileMode.Create, FileAccess.Write), System.Text.Encoding.GetEncoding(28591)))
			{
				using (MemoryStream ms = new MemoryStream())
				{
					DownloadSection(message.SequenceNumber, att.SectionId, ms);
						
					string data = m.Decode(ms.GetBuffer(), (int)ms.Length, "iso-8859-1");
                    
					sw.Write(data);
					ms.Close();
					sw.Close();
				}
			}
		}

		/// <summary>
		/// No connection check is made here. The file is opened before APPEND is sent, because the
		/// command carries the file's length as the literal size.
		/// </summary>
		public void UploadMessage(string mailbox, string messageFile)
		{
			if (string.IsNullOrEmpty(mailbox))
				ThrowHelper.ArgumentNullOrEmpty("mailbox");
			
			FileStream fs = null;
			
			try { fs = new FileStream(messageFile, FileMode.Open, FileAccess.Read); }
			catch (Exception e) { ThrowHelper.Generic("cannot open file for reading.", e); }
			
			try
			{
				processor.Execute(imap.Append(mailbox, fs.Length));
				
				// The file is sent only when the server answered APPEND with a continuation
				// request. Any other status skips the upload, and the finally block still closes
				// the file.
				if (processor.Parser.Status == CompletionStatus.Continue)
					processor.UploadFile(fs);
			}
			finally
			{
				fs.Close();
			}
		}

		public void UploadMessage(Mailbox mailbox, string messageFile)
		{
			if (mailbox == null)
				ThrowHelper.ArgumentNull("mailbox");

			UploadMessage(mailbox.FullName, messageFile);
		}

		/// <summary>
		/// Copy runs before delete, so a copy that throws leaves the originals in place. The delete
		/// step expunges the mailbox.
		/// </summary>
		public void MoveMessages(MessageInfo[] messages, string mailbox)
		{
			CopyMessages(messages, mailbox);
			DeleteMessages(messages);
		}
		
		public void MoveMessage(MessageInfo message, Mailbox mailbox)
		{
			CopyMessage(message, mailbox);
			DeleteMessage(message);
		}
		
		public void MoveMessages(MessageInfo[] messages, Mailbox mailbox)
		{
			CopyMessages(messages, mailbox);
			DeleteMessages(messages);
		}

		public void CopyMessage(MessageInfo message, string mailbox)
		{
			CheckConnectionState();

			if (mailbox == null)
				ThrowHelper.ArgumentNull("mailbox");

			if (message == null)
				ThrowHelper.ArgumentNull("message");

			processor.Execute(imap.Copy(message.SequenceNumber.ToString(), mailbox, UIDMode));
		}

		public void CopyMessage(MessageInfo message, Mailbox mailbox)
		{
			CheckConnectionState();

			if (mailbox == null)
				ThrowHelper.ArgumentNull("mailbox");

			if (message == null)
				ThrowHelper.ArgumentNull("message");

			processor.Execute(imap.Copy(message.SequenceNumber.ToString(), mailbox.FullName, UIDMode));
		}


		public void CopyMessages(MessageInfo[] messages, string mailboxFullName)
		{
			CheckConnectionState();

			if (mailboxFullName == null)
				ThrowHelper.ArgumentNull("mailbox");

			if (messages == null)
				ThrowHelper.ArgumentNull("messages");

			if (messages.Length == 0)
				ThrowHelper.Argument("messages");

			MessageSequence seq = new MessageSequence(messages);

			processor.Execute(imap.Copy(seq.ToString(), mailboxFullName, UIDMode));
		}

		public void CopyMessages(MessageInfo[] messages, Mailbox mailbox)
		{
			CheckConnectionState();

			if (mailbox == null)
				ThrowHelper.ArgumentNull("mailbox");

			if (messages == null)
				ThrowHelper.ArgumentNull("messages");

			if (messages.Length == 0)
				ThrowHelper.Argument("messages");

			MessageSequence seq = new MessageSequence(messages);

			processor.Execute(imap.Copy(seq.ToString(), mailbox.FullName, UIDMode));
		}

		/// <summary>
		/// Sets \Deleted on the sequence and then expunges. IMAP EXPUNGE removes every message
		/// marked \Deleted in the selected mailbox, not only this sequence. No connection check is
		/// made here; the public overloads above it do that.
		/// </summary>
		public void DeleteMessages(MessageSequence sequence)
		{
			Flags[] flags = { Flags.Deleted };
			
			string command = imap.Store(sequence.ToString(), GetFlagsAsStringArray(flags), true, UIDMode);
			
			processor.Execute(command);
			
			Expunge expunge = new Expunge();
			
			processor.Execute(expunge, imap.Expunge());
                
		}

		public void DeleteMessage(MessageInfo message)
		{
			CheckConnectionState();
			
			if (message == null)
				ThrowHelper.ArgumentNull("message");

			MessageSequence seq = new MessageSequence(message);
            
			DeleteMessages(seq);
		}

		public void DeleteMessages(MessageInfo[] messages)
		{
			CheckConnectionState();

			if (messages == null)
				ThrowHelper.ArgumentNull("messages");

			if (messages.Length == 0)
				ThrowHelper.Argument("messages");

			MessageSequence seq = new MessageSequence(messages);
            
			DeleteMessages(seq);
		}

		/// <summary>
		/// The search command is built with an empty first argument. The handler gathers the
		/// matching numbers into a MessageSequence.
		/// </summary>
		public MessageSequence SearchMessages(SearchCriteria criteria)
		{
			if (criteria == null)
				ThrowHelper.ArgumentNull("criteria");
			
			MessageLister lister = new MessageLister();
				
			processor.Execute(lister, imap.Search("", criteria.ToString(), UIDMode));
				
			return lister.Found;
		}

		public MessageSequence SearchMessages(SearchCriteriaCollection criteriaCollection)
		{
			CheckConnectionState();

			if (criteriaCollection == null)
				ThrowHelper.ArgumentNull("criteriaCollection");
			
			MessageLister lister = new MessageLister();
				
			processor.Execute(lister, imap.Search("", criteriaCollection.ToString(), UIDMode));
			
			return lister.Found;
		}

		public List<MessageInfo> ListMessages(MessageSequence sequence)
		{
			// The retriever gets the requested sequence along with the FETCH response that it
			// turns into MessageInfo objects.
			MessageInfoRetriever retriever = new MessageInfoRetriever(sequence);
			
			processor.Execute(retriever, imap.Fetch(sequence.ToString(), DEFINE_FULL, UIDMode));
			
			return retriever.MessageInfos;
		}

		public List<MessageInfo> ListMessages()
		{
			// A default SearchCriteria is passed, so the result is whatever that criteria matches.
			return ListMessages(new SearchCriteria());
		}

		public List<MessageInfo> ListMessages(SearchCriteriaCollection criteriaCollection)
		{
			CheckConnectionState();
				
			MessageSequence seq = SearchMessages(criteriaCollection);
				
			// A search that finds nothing yields null rather than an empty list, so callers must
			// check for null.
			if (seq != null && seq.Count > 0)
				return ListMessages(seq);
			else
				return null;
		}

		public List<MessageInfo> ListMessages(SearchCriteria criteria)
		{
			CheckConnectionState();
				
			MessageSequence seq = SearchMessages(criteria);
				
			if (seq == null)
				return null;
				
			if (seq.Count > 0)
				return ListMessages(seq);
			else
				return null;
		}
		
		#region Flags
		/// <summary>
		/// Same STORE call as DeleteMessages, with the flag strings from GetFlagsAsStringArray. No
		/// connection check is made here.
		/// </summary>
		public void SetFlags(MessageSequence sequence, Flags[] flags)
		{
			string cmd = imap.Store(sequence.ToString(), GetFlagsAsStringArray(flags), true, UIDMode);
			
			processor.Execute(cmd);
		}

		public void SetFlags(MessageInfo message, Flags[] flags)
		{
			CheckConnectionState();
			
			if (message == null)
				ThrowHelper.ArgumentNull("message");

			MessageSequence seq = new MessageSequence(message);
			
			SetFlags(seq, flags);
		}

		public void SetFlags(MessageInfo[] messages, Flags[] flags)
		{
			if (messages == null)
				ThrowHelper.ArgumentNull("messages");
			
			if (messages.Length == 0)
				ThrowHelper.Argument("messages");
			
			MessageSequence seq = new MessageSequence(messages);
			
			SetFlags(seq, flags);
		}

		/// <summary>
		/// Turns flag values into IMAP flag strings in input order, keeping duplicates. {Seen,
		/// Deleted} gives ["\\Seen", "\\Deleted"]. Forwarded becomes a keyword without a backslash,
		/// because it is not a system flag. An empty array, or one holding only unmapped values,
		/// yields null rather than an empty array.
		/// </summary>
		public static string [] GetFlagsAsStringArray(Flags[] flags)
		{
			List<string> strFlags = new List<string>();
			
			foreach (Flags flag in flags)
			{
				switch(flag)
				{
					case Flags.Answered:
						strFlags.Add("\\Answered");
						break;
					case Flags.Seen:
						strFlags.Add("\\Seen");
						break;
					case Flags.Deleted:
						strFlags.Add("\\Deleted");
						break;
					case Flags.Draft:
						strFlags.Add("\\Draft");
						break;
					case Flags.Flagged:
						strFlags.Add("\\Flagged");
						break;
					case Flags.Forwarded:
						strFlags.Add("Forwarded");
						break;
				}
			}
			
			if (strFlags.Count > 0)
				return strFlags.ToArray();
			else
				return null;
		}
		
		#endregion

		#region Operations on Mailboxes
		public void CreateMailbox(string mailbox)
		{
			CheckConnectionState();

			if (string.IsNullOrEmpty(mailbox))
				ThrowHelper.ArgumentNullOrEmpty("mailbox");

			processor.Execute(imap.Create(mailbox));
		}

		/// <summary>
		/// Builds the full name as the parent's full name, its delimiter and the new name. A parent
		/// "INBOX" with delimiter '/' and name "Work" gives "INBOX/Work". With no parent the bare
		/// name is used, and the new object's delimiter is '\0'.
		/// </summary>
		public Mailbox CreateMailbox(Mailbox parent, string name)
		{
			if (string.IsNullOrEmpty(name))
				ThrowHelper.ArgumentNullOrEmpty("name");

			string mbox = string.Format("{0}{1}{2}", parent == null ? "" : parent.FullName, parent == null ? "" : parent.Delimiter.ToString(), name);
			
			CreateMailbox(mbox);

			Mailbox newMailbox = new Mailbox(name, parent == null ? '\x0000' : parent.Delimiter, Mailbox.MailboxFlags.None);

            // The local tree is updated only after the server call returns, with the child keyed
            // by its short name.
            if (parent != null)
                parent.Children.Add(name, newMailbox);

			return newMailbox;
		}

		public void MoveMailbox(string source, string destination)
		{
			CheckConnectionState();

			if (string.IsNullOrEmpty(source))
				ThrowHelper.ArgumentNullOrEmpty("source");

			if (string.IsNullOrEmpty(destination))
				ThrowHelper.ArgumentNullOrEmpty("destination");
	
			processor.Execute(imap.Rename(source, destination));
		}

		/// <summary>
		/// The source keeps its short name under the destination. A null destination moves it to
		/// the top level, for example "INBOX/Old" to "Old".
		/// </summary>
		public void MoveMailbox(Mailbox source, Mailbox destination)
		{
			if (source == null)
				ThrowHelper.ArgumentNull("source");

			string mbox = string.Format("{0}{1}{2}", destination == null ? "" : destination.FullName, destination == null ? "" : destination.Delimiter.ToString(), source.Name);

			MoveMailbox(source.FullName, mbox);
		}

		public void DeleteMailbox(string mailbox)
		{
			CheckConnectionState();

			if (string.IsNullOrEmpty(mailbox))
				ThrowHelper.ArgumentNull("mailbox");

			processor.Execute(imap.Delete(mailbox));
		}

		/// <summary>
		/// Lists the whole subtree first so that the Children collections reflect the server, then
		/// deletes the descendants. A NoSelect mailbox keeps itself and loses only its children.
		/// Afterwards the parent is listed again, one level deep.
		/// </summary>
		public void DeleteMailbox(Mailbox mailbox)
		{
			if (mailbox == null)
				ThrowHelper.ArgumentNull("mailbox");

			ListMailboxes(mailbox, false);
			
			DeleteMailboxChildren(mailbox);
			
			if ((mailbox.Flags & Mailbox.MailboxFlags.NoSelect) == Mailbox.MailboxFlags.NoSelect)
				return;

			DeleteMailbox(mailbox.FullName);
			
			if (mailbox.Parent != null)
				ListMailboxes(mailbox.Parent, true);
		}

		/// <summary>
		/// Deletes in post-order, grandchildren before their parent. NoSelect entries are skipped
		/// on the server but their children are still deleted.
		/// </summary>
		void DeleteMailboxChildren(Mailbox mailbox)
		{
			foreach (Mailbox m in mailbox.Children.Values)
			{
				DeleteMailboxChildren(m);
				if ((m.Flags & Mailbox.MailboxFlags.NoSelect) != Mailbox.MailboxFlags.NoSelect)
					DeleteMailbox(m.FullName);
			}
		}

		public void RenameMailbox(string from, string to)
		{
			CheckConnectionState();

			if (string.IsNullOrEmpty(from))
				ThrowHelper.ArgumentNullOrEmpty("from");

			if (string.IsNullOrEmpty(to))
				ThrowHelper.ArgumentNullOrEmpty("to");

			processor.Execute(imap.Rename(from, to));
		}

		public void RenameMailbox(Mailbox mailbox, string name)
		{
			if (mailbox == null)
				ThrowHelper.ArgumentNull("mailbox");

			if (string.IsNullOrEmpty(name))
				ThrowHelper.ArgumentNullOrEmpty("name");

			// A name that Tools.Compare reports as matching the current name is rejected before
			// any server call.
			if (Tools.Compare(name, mailbox.Name))
				ThrowHelper.Argument("name");

			string oldname = mailbox.FullName;

			string backup = mailbox.Name;
			
			// The name is swapped in for a moment only to read the FullName it would give, then
			// restored. The server rename therefore runs with the object unchanged, and the local
			// Rename happens only after it returns.
			mailbox.Name = name;
			
			string nouveau = mailbox.FullName;

            mailbox.Name = backup;
			
			RenameMailbox(oldname, nouveau);

			mailbox.Rename(name);
		}

		public void Subscribe(string mailbox)
		{
			CheckConnectionState();

			if (string.IsNullOrEmpty(mailbox))
				ThrowHelper.ArgumentNull("mailbox");
			
			processor.Execute(imap.Subscribe(mailbox));
		}

		public void Subscribe(Mailbox mailbox)
		{
			if (mailbox == null)
				ThrowHelper.ArgumentNull("mailbox");
			
			Subscribe(mailbox.FullName);
		}

		public void Unsubscribe(string mailbox)
		{
			CheckConnectionState();
			
			if (string.IsNullOrEmpty(mailbox))
				ThrowHelper.ArgumentNull("mailbox");

			processor.Execute(imap.Unsubscribe(mailbox));
		}

		public void Unsubscribe(Mailbox mailbox)
		{
			if (mailbox == null)
				ThrowHelper.ArgumentNull("mailbox");

			Unsubscribe(mailbox.FullName);
		}

		public IEnumerable<Mailbox> ListSubscribedMailboxes(string reference, string mailbox)
		{
			CheckConnectionState();
			
			if (mailbox == null)
				mailbox = "";
			
			if (reference == null)
				reference = "";
			
			MailboxLister lister = new MailboxLister(true);
			processor.Execute(lister, imap.Lsub(reference, mailbox));
			return lister.Items;		
		}

		public IEnumerable<Mailbox> ListSubscribedMailboxes(Mailbox parent, bool shallow)
		{
			CheckConnectionState();

			MailboxLister lister = new MailboxLister(parent, true);
			string reference = "";
			// The pattern is the parent's full name and delimiter followed by "%" for one level or
			// "*" for all levels. A parent "INBOX" with delimiter '/' and shallow set gives
			// "INBOX/%", and no parent gives just "%" or "*".
			string boxname = string.Format("{0}{1}{2}", parent == null ? "" : parent.FullName, parent == null ? "" : parent.Delimiter.ToString(), shallow ? "%" : "*");
			processor.Execute(lister, imap.Lsub(reference, boxname));
			return lister.Items;		
		}


		public IEnumerable<Mailbox> ListMailboxes(string reference, string mailbox)
		{
			CheckConnectionState();

			if (mailbox == null)
				mailbox = "";
			
			if (reference == null)
				reference = "";
			
			// The false flag selects a LIST result, where the subscribed listers above pass true
			// for LSUB.
			MailboxLister lister = new MailboxLister(false);
			
			processor.Execute(lister, imap.List(reference, mailbox));
			
			return lister.Items;		
		}

		public IEnumerable<Mailbox> ListMailboxes(Mailbox parent, bool shallow)
		{
			CheckConnectionState();

			MailboxLister lister = new MailboxLister(parent, false);
			string reference = "";
			string boxname = string.Format("{0}{1}{2}", parent == null ? "" : parent.FullName, parent == null ? "" : parent.Delimiter.ToString(), shallow ? "%" : "*");
			processor.Execute(lister, imap.List(reference, boxname));
			return lister.Items;
		}
		#endregion

		public MailboxSelectionInfo Select(string mailbox)
		{
			CheckConnectionState();
			
			if (string.IsNullOrEmpty(mailbox))
				ThrowHelper.ArgumentNull("mailbox");
			
			SelectCommand cmd = new SelectCommand();
			
			processor.Execute(cmd, imap.Select(mailbox));
			
			// The protocol state becomes Selected only after SELECT returns, so commands that need
			// a selected mailbox can be built from then on.
			ChangeImapState(ImapState.Selected);

			return cmd.SelectionInfo;
		}

		public MailboxSelectionInfo Select(Mailbox mailbox)
		{
			if (mailbox == null)
				throw new ArgumentNullException("mailbox");

			if ((mailbox.Flags & Mailbox.MailboxFlags.NoSelect) == Mailbox.MailboxFlags.NoSelect)
                ThrowHelper.Argument("Cannot select this mailbox");
                
			return Select(mailbox.FullName);
		}

		public MailboxSelectionInfo Examine(string mailbox)
		{
			CheckConnectionState();

			if (string.IsNullOrEmpty(mailbox))
				ThrowHelper.ArgumentNull("mailbox");

			// EXAMINE reuses the SELECT handler for its response but leaves the protocol state
			// unchanged.
			SelectCommand cmd = new SelectCommand();
			
			processor.Execute(cmd, imap.Examine(mailbox));

			return cmd.SelectionInfo;
		}

		public MailboxSelectionInfo Examine(Mailbox mailbox)
		{
			if (mailbox == null)
				throw new ArgumentNullException("mailbox");

			if ((mailbox.Flags & Mailbox.MailboxFlags.NoSelect) == Mailbox.MailboxFlags.NoSelect)
                ThrowHelper.Argument("Cannot select this mailbox");
                
			return Examine(mailbox.FullName);
		}

		public void Close()
		{
			CheckConnectionState();
			
			// After CLOSE the client drops back to Authenticated, and Select must run again before
			// message commands.
			processor.Execute(imap.Close());
			
			ChangeImapState(ImapState.Authenticated);
		}
		
		/// <summary>
		/// Protocol states understood by ChangeImapState. They are separate from ConnectionState,
		/// which tracks only the socket.
		/// </summary>
		enum ImapState { Connected, Authenticated, Selected };
	}

    public class DataTraceEventArgs : EventArgs
    {
        public DataTraceEventArgs(string data, bool tx)
        {
            // Direction is prefixed to the text: sent data "a1 NOOP" becomes "TX: a1 NOOP", and
            // received data gets "RX: ".
            Data = (tx ? "TX: " : "RX: ") + data;
        }

        public string Data { get; set; }
    }
	
}
