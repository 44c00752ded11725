using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
namespace nsoftware.BribeNex {
    /// <summary>
    /// The exception that is thrown when an error occurs with Imap.
    /// </summary>
    public class BribeNexImapException : BribeNexException {

        public BribeNexImapException() {
        }

        public BribeNexImapException(string msg) : base(msg) {
        }

        public BribeNexImapException(string msg, Exception e) : base(msg, e) {
        }

        /// <summary>
        /// This is internal so that only library code can wrap its own ipw61bn errors. Public
        /// callers use the message-based constructors.
        /// </summary>
        internal BribeNexImapException(nsoftware.core.ipw61bn e) : base(e) {
        }
    }

    #region Event Arg Classes


    /// <summary>
    ///<para>The event arguments passed to the <c>OnConnectionStatus</c> event.</para> 
    /// </summary>
    public class ImapConnectionStatusEventArgs : EventArgs {

        /// <summary>
        /// These fields are internal so that the component can fill them before raising the event.
        /// Handlers see the values only through the read-only properties.
        /// </summary>
        internal string _ConnectionEvent;
        internal int _StatusCode;
        internal string _Description;

        /// <summary>
        /// The type of connection event for which the status or error is reported.
        /// </summary>
        public string ConnectionEvent{
            get {
                string value__ = this._ConnectionEvent;
                return value__;
            }
        }

        /// <summary>
        /// The status code or error code received for the connection event.
        /// </summary>
        public int StatusCode{
            get {
                int value__ = this._StatusCode;
                return value__;
            }
        }

        /// <summary>
        /// The textual description of the status or error.
        /// </summary>
        public string Description{
            get {
                string value__ = this._Description;
                return value__;
            }
        }


        public ImapConnectionStatusEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnEndTransfer</c> event.</para> 
    /// </summary>
    public class ImapEndTransferEventArgs : EventArgs {

        public ImapEndTransferEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnError</c> event.</para> 
    /// </summary>
    public class ImapErrorEventArgs : EventArgs {

        /// <summary>
        /// The error code is stored as given by the component. The args class does no mapping or
        /// range check on it.
        /// </summary>
        internal int _ErrorCode;
        internal string _Description;

        /// <summary>
        /// The error code as received from IMAP4.
        /// </summary>
        public int ErrorCode{
            get {
                int value__ = this._ErrorCode;
                return value__;
            }
        }

        /// <summary>
        /// The textual description of the error.
        /// </summary>
        public string Description{
            get {
                string value__ = this._Description;
                return value__;
            }
        }


        public ImapErrorEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnMailboxACL</c> event.</para> 
    /// </summary>
    public class ImapMailboxACLEventArgs : EventArgs {

        /// <summary>
        /// All three values are strings set by the component; none is parsed or checked here.
        /// </summary>
        internal string _Mailbox;
        internal string _User;
        internal string _Rights;

        /// <summary>
        /// The name of the mailbox.
        /// </summary>
        public string Mailbox{
            get {
                string value__ = this._Mailbox;
                return value__;
            }
        }

        /// <summary>
        /// The user listed.
        /// </summary>
        public string User{
            get {
                string value__ = this._User;
                return value__;
            }
        }

        /// <summary>
        /// The rights of the listed user.
        /// </summary>
        public string Rights{
            get {
                string value__ = this._Rights;
                return value__;
            }
        }


        public ImapMailboxACLEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnMailboxList</c> event.</para> 
    /// </summary>
    public class ImapMailboxListEventArgs : EventArgs {

        /// <summary>
        /// The separator is kept as a string rather than a char, so it can be empty or longer than
        /// one character without any change to this class.
        /// </summary>
        internal string _Mailbox;
        internal string _Separator;
        internal string _Flags;

        /// <summary>
        /// The name of the mailbox currently being listed.
        /// </summary>
        public string Mailbox{
            get {
                string value__ = this._Mailbox;
                return value__;
            }
        }

        /// <summary>
        /// The character used to separate nested mailbox names.
        /// </summary>
        public string Separator{
            get {
                string value__ = this._Separator;
                return value__;
            }
        }

        /// <summary>
        /// Flags associated with the current mailbox.
        /// </summary>
        public string Flags{
            get {
                string value__ = this._Flags;
                return value__;
            }
        }


        public ImapMailboxListEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnMessageInfo</c> event.</para> 
    /// </summary>
    public class ImapMessageInfoEventArgs : EventArgs {

        /// <summary>
        /// Every field except the byte size is kept as the raw string, so the date and flags stay
        /// in whatever form the component supplied.
        /// </summary>
        internal string _MessageId;
        internal string _Subject;
        internal string _MessageDate;
        internal string _From;
        internal string _Flags;
        /// <summary>
        /// Size is a 32-bit int, so it cannot hold a value of 2 GiB (2,147,483,648 bytes) or more.
        /// </summary>
        internal int _Size;

        /// <summary>
        /// The message ID of the message.
        /// </summary>
        public string MessageId{
            get {
                string value__ = this._MessageId;
                return value__;
            }
        }

        /// <summary>
        /// The subject of the message.
        /// </summary>
        public string Subject{
            get {
                string value__ = this._Subject;
                return value__;
            }
        }

        /// <summary>
        /// The date of the message.
        /// </summary>
        public string MessageDate{
            get {
                string value__ = this._MessageDate;
                return value__;
            }
        }

        /// <summary>
        /// The address of the message's sender.
        /// </summary>
        public string From{
            get {
                string value__ = this._From;
                return value__;
            }
        }

        /// <summary>
        /// The flags set on the current message.
        /// </summary>
        public string Flags{
            get {
                string value__ = this._Flags;
                return value__;
            }
        }

        /// <summary>
        /// The size, in bytes, of the message.
        /// </summary>
        public int Size{
            get {
                int value__ = this._Size;
                return value__;
            }
        }


        public ImapMessageInfoEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnMessagePart</c> event.</para> 
    /// </summary>
    public class ImapMessagePartEventArgs : EventArgs {

        internal string _PartId;
        /// <summary>
        /// The part size is also a 32-bit int, with the same upper limit as the message size.
        /// </summary>
        internal int _Size;
        internal string _ContentType;
        internal string _Filename;
        internal string _ContentEncoding;
        internal string _Parameters;
        /// <summary>
        /// This stays at its default value (null) unless the component sets it.
        /// </summary>
        internal string _MultipartMode;

        /// <summary>
        /// The part ID of the current message part.
        /// </summary>
        public string PartId{
            get {
                string value__ = this._PartId;
                return value__;
            }
        }

        /// <summary>
        /// The size, in bytes, of the current message part.
        /// </summary>
        public int Size{
            get {
                int value__ = this._Size;
                return value__;
            }
        }

        /// <summary>
        /// The content-type of the current message part.
        /// </summary>
        public string ContentType{
            get {
                string value__ = this._ContentType;
                return value__;
            }
        }

        /// <summary>
        /// The filename of the current message part, if specified.
        /// </summary>
        public string Filename{
            get {
                string value__ = this._Filename;
                return value__;
            }
        }

        /// <summary>
        /// The content-encoding of the current message part.
        /// </summary>
        public string ContentEncoding{
            get {
                string value__ = this._ContentEncoding;
                return value__;
            }
        }

        /// <summary>
        /// Any parameters specified separately from the content-type and content-encoding.
        /// </summary>
        public string Parameters{
            get {
                string value__ = this._Parameters;
                return value__;
            }
        }

        /// <summary>
        /// The multipart mode if the current message part is multipart
        /// </summary>
        public string MultipartMode{
            get {
                string value__ = this._MultipartMode;
                return value__;
            }
        }


        public ImapMessagePartEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnPITrail</c> event.</para> 
    /// </summary>
    public class ImapPITrailEventArgs : EventArgs {

        /// <summary>
        /// Only 0, 1 and 2 are documented, but this class stores any int it is given, so handlers
        /// should tolerate other values.
        /// </summary>
        internal int _Direction;
        internal string _Message;

        /// <summary>
        /// <para>The direction of the trace message.
        /// Possible values are:</para><para>0 (client -> server), </para><para>1 (client &lt;- server), and </para><para>2 (Internal Info).</para>
        /// </summary>
        public int Direction{
            get {
                int value__ = this._Direction;
                return value__;
            }
        }

        /// <summary>
        /// The content of the trace message.
        /// </summary>
        public string Message{
            get {
                string value__ = this._Message;
                return value__;
            }
        }


        public ImapPITrailEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnStartTransfer</c> event.</para> 
    /// </summary>
    public class ImapStartTransferEventArgs : EventArgs {

        public ImapStartTransferEventArgs() {

        }
    }

    /// <summary>
    ///<para>The event arguments passed to the <c>OnTransfer</c> event.</para> 
    /// </summary>
    public class ImapTransferEventArgs : EventArgs {

        /// <summary>
        /// This is a long, unlike the int sizes above, so running totals past 2,147,483,647 bytes
        /// do not overflow.
        /// </summary>
        internal long _BytesTransferred;
        /// <summary>
        /// Each event carries one chunk, not the accumulated text. Combine chunks from successive
        /// events if the whole response is needed.
        /// </summary>
        internal string _Text;

        /// <summary>
        /// The total number of bytes transferred this transfer so far.
        /// </summary>
        public long BytesTransferred{
            get {
                long value__ = this._BytesTransferred;
                return value__;
            }
        }

        /// <summary>
        /// A chunk of data received from the server in text format.
        /// </summary>
        public string Text{
            get {
                string value__ = this._Text;
                return value__;
            }
        }


        public ImapTransferEventArgs() {

        }
    }

    #endregion

}
