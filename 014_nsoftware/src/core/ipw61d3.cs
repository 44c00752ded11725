/*
 * Implements an FTP client on top of ipw61bw: every public operation becomes a numbered action,
 * and DoAction runs it. DoAction records the running action in currentAction, refuses overlapping
 * work, logs on automatically and restores state afterwards. Commands go out through SendCommand,
 * which reads reply lines until it reaches a final status and throws on anything that is not 1xx,
 * 2xx or 3xx. Transfers and listings open a second connection (ipw61c1), either passive (PASV or
 * EPSV) or active (PORT, on a listener whose port comes from portRange), and send REST first when
 * a restart offset is set. Settings come in through c9, and log, progress and completion events go
 * out to the ipw61u owner.
 */
using System;
using System.Runtime.CompilerServices;

namespace nsoftware.core
{
    /// <summary>
    /// Acts as the control connection; the fields below hold per-session settings that DoAction and
    /// the transfer helpers read when an action runs.
    /// </summary>
    internal class ipw61d3 : ipw61bw
    {
        
        /// <summary>
        /// Fields a, b and c are built by ipw61b2.s from the texts "220", "234" and "334". Fields d
        /// and e are built from "AUTH TLS" and "AUTH SSL" joined with ipw61bp.g, the same value
        /// SendCommand passes to ht after every command.
        /// </summary>
        protected internal static byte[] a = ipw61b2.s(nsoftware.core.j2cs.ipw61s.e("220"));
        
        protected internal static byte[] b = ipw61b2.s(nsoftware.core.j2cs.ipw61s.e("234"));
        
        protected internal static byte[] c = ipw61b2.s(nsoftware.core.j2cs.ipw61s.e("334"));
        
        protected internal static byte[] d = ipw61b2.s(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("AUTH TLS"), ipw61bp.g));
        
        protected internal static byte[] e = ipw61b2.s(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("AUTH SSL"), ipw61bp.g));
        
        /// <summary>
        /// Holds the second connection for the current transfer. Each OpenPassiveTransfer or
        /// OpenActiveTransfer call replaces it, CloseDataConnection closes it, and cw, bh, bi and
        /// cy forward their values to it whenever it is non-null.
        /// </summary>
        private ipw61c1 dataConnection;
        
        /// <summary>
        /// Holds the command text that action 18 sends unchanged. Only u sets it, and u turns null
        /// into ipw61bp.d.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s rawCommand = nsoftware.core.j2cs.ipw61s.e("");
        
        /// <summary>
        /// Holds the number of the action DoAction is running, or 0 when idle. The value 1 marks an
        /// abort, and it is how an action in progress learns it was interrupted.
        /// </summary>
        private int currentAction = 0;
        
        /// <summary>
        /// Holds the transfer type: cy(1) sends TYPE A and cy(2) sends TYPE I. Logon re-sends it,
        /// ListDirectory switches 2 to 1 for the length of a listing, and Upload passes i == 1 to
        /// hv.
        /// </summary>
        internal int i = 0;
        
        /// <summary>
        /// Kept as text. REST is sent only for a download (4) or a STOR upload (5), and only when
        /// the value is not exactly "0". Its parsed long is also handed to the data connection.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s restartOffset = nsoftware.core.j2cs.ipw61s.e("0");
        
        /// <summary>
        /// OpenDataTransfer reads this to choose OpenPassiveTransfer over OpenActiveTransfer.
        /// </summary>
        private bool passiveMode = false;
        
        /// <summary>
        /// user, password and account are sent by Logon as USER, PASS and ACCT, each only when it
        /// has non-zero length. Their setters map null to ipw61bp.d, so none of them is null after
        /// construction.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s user;
        
        private nsoftware.core.j2cs.ipw61s password;
        
        private nsoftware.core.j2cs.ipw61s account;
        
        /// <summary>
        /// Set while base.bj runs, so that a second caller of bj waits in an hc() loop instead of
        /// reading at the same time.
        /// </summary>
        private bool busyReading = false;
        
        /// <summary>
        /// Set by aa, which also sends CWD or CDUP when f5() is true. en refreshes it from the PWD
        /// reply.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s remoteDirectory;
        
        /// <summary>
        /// Argument of RETR, STOR, APPE, DELE, RNFR, MKD, RMD, MDTM and SIZE, and the optional
        /// argument of LIST and NLST.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s remoteFile;
        
        /// <summary>
        /// RNTO argument for action 7; only w sets it.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s renameTarget;
        
        /// <summary>
        /// Comma-separated list of single ports and ranges, used only in active mode. CountPorts
        /// and NextPort parse it afresh each time they are called.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s portRange = ipw61bp.d;
        
        /// <summary>
        /// The port the last listener was tried on. NextPort starts from it, so consecutive active
        /// transfers walk through the range and wrap round to its lowest port.
        /// </summary>
        private int lastPort = 0;
        
        /// <summary>
        /// When false, Download stops with ipw61d7(144) if base.g is non-empty and an ipw61t built
        /// from it returns true from i().
        /// </summary>
        private bool overwrite = true;
        
        /// <summary>
        /// Makes OpenPassiveTransfer send EPSV instead of PASV, take only the port from the reply,
        /// and use f6() as the host.
        /// </summary>
        private bool useEpsv = false;
        
        /// <summary>
        /// When true, the data connection is opened with iz before REST and the transfer command go
        /// out. When false, the commands are sent first and the connection is opened afterwards.
        /// </summary>
        private bool connectDataFirst = true;
        
        /// <summary>
        /// Applies to PASV only: f6() is used as the data host instead of the four numbers in the
        /// reply.
        /// </summary>
        private bool useRemoteHostForPassive = false;
        
        /// <summary>
        /// Receives every event forwarded by h8, ek, cx, es, lb, de and db. It stays null when the
        /// component passed in is not an ipw61u, and in that case all events are dropped.
        /// </summary>
        private ipw61u owner = null;
        
        /// <summary>
        /// Each of dv, bi and bh runs in its own try block, so an ipw61bn from one does not skip
        /// the others. The string properties are then reset before d7 and cl are called.
        /// </summary>
        public ipw61d3(object component, object context) : 
                base(component, context)
        {
            if (component is ipw61u)
            {
                this.owner = (ipw61u)component;
            }
            try
            {
                this.dv(21);
            }
            catch (ipw61bn)
            {
            }
            try
            {
                this.bi(20480);
            }
            catch (ipw61bn)
            {
            }
            try
            {
                this.bh(20480);
            }
            catch (ipw61bn)
            {
            }
            this.ResetProperties();
            this.d7(ipw61bp.k);
            this.cl(true);
        }
        
        /// <summary>
        /// Requests action 1, which DoAction sends to Abort. DoAction ignores it when nothing is
        /// running or f5() is false, and it is one of the few actions accepted while another one
        /// runs.
        /// </summary>
        public void ez()
        {
            this.cx(1);
        }
        
        /// <summary>
        /// Action 12: appends to remoteFile with APPE over a new data connection.
        /// </summary>
        public void ex()
        {
            this.cx(12);
        }
        
        /// <summary>
        /// Stores fileName in remoteFile and then runs action 6, which sends DELE.
        /// </summary>
        public void z(nsoftware.core.j2cs.ipw61s fileName)
        {
            this.y(fileName);
            this.cx(6);
        }
        
        /// <summary>
        /// Action 4: Download, which sends RETR for remoteFile.
        /// </summary>
        public void et()
        {
            this.cx(4);
        }
        
        /// <summary>
        /// Action 0 skips every state check in DoAction and only calls the cy() override, which
        /// covers both connections.
        /// </summary>
        public void ew()
        {
            this.cx(0);
        }
        
        /// <summary>
        /// Action 8: a name listing over NLST.
        /// </summary>
        public void ej()
        {
            this.cx(8);
        }
        
        /// <summary>
        /// Action 9: a full listing over LIST.
        /// </summary>
        public void ep()
        {
            this.cx(9);
        }
        
        /// <summary>
        /// Action 3: Logoff, which sends QUIT only when f5() is true.
        /// </summary>
        public void eg()
        {
            this.cx(3);
        }
        
        /// <summary>
        /// Action 2: Logon. Most other actions also start it themselves when f5() is false.
        /// </summary>
        public void eq()
        {
            this.cx(2);
        }
        
        /// <summary>
        /// The directory name travels through remoteFile, so this overwrites any file name set
        /// earlier before MKD (action 10) is sent.
        /// </summary>
        public void ac(nsoftware.core.j2cs.ipw61s directory)
        {
            this.y(directory);
            this.cx(10);
        }
        
        /// <summary>
        /// As with ac, the name is stored in remoteFile, then RMD (action 11) is sent.
        /// </summary>
        public void v(nsoftware.core.j2cs.ipw61s directory)
        {
            this.y(directory);
            this.cx(11);
        }
        
        /// <summary>
        /// Action 7 sends RNFR with the current remoteFile and then RNTO with newName. RNTO goes
        /// out only if the RNFR reply is accepted, because SendCommand throws on any reply that
        /// does not start with 1, 2 or 3.
        /// </summary>
        public void w(nsoftware.core.j2cs.ipw61s newName)
        {
            this.renameTarget = newName;
            this.cx(7);
        }
        
        /// <summary>
        /// Action 13: STOU, the only upload that does not need remoteFile.
        /// </summary>
        public void e3()
        {
            this.cx(13);
        }

        /// <summary>
        /// Action 5: STOR remoteFile.
        /// </summary>
        public void em()
        {
            this.cx(5);
        }
        
        /// <summary>
        /// Handles four named settings and passes every other name to base.c9. For each of the
        /// four, setting.b() true means a read: the current value is returned appended to
        /// ipw61bp.d. Otherwise the value from setting.g() or setting.e() is stored and ipw61bp.d
        /// is returned.
        /// </summary>
        protected internal override nsoftware.core.j2cs.ipw61s c9(ipw61en setting)
        {
            nsoftware.core.j2cs.ipw61s result;
            if (setting.a(nsoftware.core.j2cs.ipw61s.e("PortRange")))
            {
                if (!setting.b())
                {
                    this.ae(setting.g());
                    result = ipw61bp.d;
                }
                else
                {
                    result = nsoftware.core.j2cs.ipw61s.l(ipw61bp.d, this.e1());
                }
            }
            else if (setting.a(nsoftware.core.j2cs.ipw61s.e("ConnectDIFirst")))
            {
                if (setting.b())
                {
                    // A bool concatenated onto a string becomes "True" or "False", which is the
                    // text returned for boolean settings.
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.IsConnectDataFirst());
                }
                else
                {
                    this.SetConnectDataFirst(setting.e());
                    result = ipw61bp.d;
                }
            }
            else if (setting.a(nsoftware.core.j2cs.ipw61s.e("UseRemoteHostAddressForPassive")))
            {
                if (!setting.b())
                {
                    this.useRemoteHostForPassive = setting.e();
                    result = ipw61bp.d;
                }
                else
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.useRemoteHostForPassive);
                }
            }
            else if (setting.a(nsoftware.core.j2cs.ipw61s.e("UseEPSV")))
            {
                if (!setting.b())
                {
                    this.useEpsv = setting.e();
                    result = ipw61bp.d;
                }
                else
                {
                    result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.useEpsv);
                }
            }
            else
            {
                result = base.c9(setting);
            }
            return result;
        }
        
        private bool IsConnectDataFirst()
        {
            bool result = this.connectDataFirst;
            return result;
        }
        
        private void SetConnectDataFirst(bool value)
        {
            this.connectDataFirst = value;
        }
        
        /// <summary>
        /// Applies the value to the data connection first and then to this connection, inside the
        /// base.s bracket; ipw61g.c runs in finally even on exceptions.
        /// </summary>
        public void cw(int value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.dataConnection != null)
                {
                    this.dataConnection.a2(value);
                }
                base.a2(value);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// The order is the reverse of cw: this connection first, then the data connection if one
        /// exists.
        /// </summary>
        public override void bh(int size)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                base.bh(size);
                if (this.dataConnection != null)
                {
                    this.dataConnection.bh(size);
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// Same pattern as bh: base first, then the data connection when present.
        /// </summary>
        public override void bi(int size)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                base.bi(size);
                if (this.dataConnection != null)
                {
                    this.dataConnection.bi(size);
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// The chained assignment gives user, password, account, base.g, remoteDirectory and
        /// remoteFile the same value, ipw61bp.d.
        /// </summary>
        private void ResetProperties()
        {
            this.user = (this.password = (this.account = (base.g = (this.remoteDirectory = (this.remoteFile = ipw61bp.d)))));
        }
        
        public void cf(bool value)
        {
            this.overwrite = value;
        }
        
        public bool er()
        {
            bool result = this.overwrite;
            return result;
        }
        
        /// <summary>
        /// Sends command unless replyOnly is set, then reads reply lines until a final one arrives.
        /// A line whose fourth character is '-' opens a multi-line reply, and its three-digit code
        /// is remembered. Later lines are skipped until one starts with that code, and that line is
        /// then judged like a single-line reply. Example: "230-Welcome", "text", "230 Done" returns
        /// on the third line.
        /// </summary>
        private void SendCommand(nsoftware.core.j2cs.ipw61s command, bool replyOnly)
        {
            if (command != null)
            {
                // PASS commands are logged as a masked text, so the password never reaches the h8
                // log.
                this.h8(0, command.k("PASS ") ? nsoftware.core.j2cs.ipw61s.e("PASS ********") : command);
            }
            // With replyOnly, gg is called instead of sending anything. A null base.f afterwards
            // means nothing is waiting, and the method returns quietly.
            if (replyOnly)
            {
                this.gg();
                if (base.f == null)
                {
                    return;
                }
            }
            else
            {
                this.ht(command, ipw61bp.g);
            }
            bool protocolError = false;
            nsoftware.core.j2cs.ipw61s pendingCode = nsoftware.core.j2cs.ipw61s.e(string.Empty);
            for (;;)
            {
                this.h8(1, base.f);
                // During an abort the line is only annotated in the log with direction 2; it is
                // still parsed below.
                if (this.currentAction == 1)
                {
                    this.h8(2, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Ignoring reply \""), base.f), nsoftware.core.j2cs.ipw61s.e("\" due to client abort request.")));
                }
                // A line that starts with the remembered code ends the multi-line block, and falls
                // through to the checks below.
                if (pendingCode.s() > 0 && base.f.k(nsoftware.core.j2cs.ipw61s.c(pendingCode)))
                {
                    pendingCode = ipw61bp.d;
                }
                if (pendingCode.s() == 0)
                {
                    if (base.f.s() < 4)
                    {
                        protocolError = true;
                    }
                    else if (base.f.p(3) != '-')
                    {
                        // A final line starting with 1, 2 or 3 returns. A line starting with 4, 5
                        // or anything else, a line shorter than four characters, or a non-numeric
                        // code before '-' throws ipw61d7(141) with the line in the message.
                        char status = base.f.p(0);
                        if (status == '1' || status == '2' || status == '3')
                        {
                            return;
                        }
                        protocolError = true;
                    }
                    else
                    {
                        try
                        {
                            // int.Parse only checks that the first three characters form a number;
                            // the parsed value is discarded and the text itself is kept as
                            // pendingCode.
                            int.Parse(base.f.d(0, 3));
                            pendingCode = nsoftware.core.j2cs.ipw61s.e(base.f.d(0, 3));
                        }
                        catch (global::System.FormatException)
                        {
                            protocolError = true;
                        }
                    }
                }
                if (protocolError)
                {
                    throw new ipw61d7(141, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("FTP protocol error. "), base.f), nsoftware.core.j2cs.ipw61s.e(".")));
                }
                // Calls the bj override, which waits while another read is in progress, before the
                // loop examines base.f again.
                this.bj();
            }
        }
        
        /// <summary>
        /// Null becomes ipw61bp.d, so Logon can call s() on the value without a null check;
        /// password and account follow the same rule.
        /// </summary>
        public void ab(nsoftware.core.j2cs.ipw61s value)
        {
            this.user = ((value != null) ? value : ipw61bp.d);
        }
        
        public nsoftware.core.j2cs.ipw61s ei()
        {
            nsoftware.core.j2cs.ipw61s result = this.user;
            return result;
        }
        
        public void ad(nsoftware.core.j2cs.ipw61s value)
        {
            this.password = ((value != null) ? value : ipw61bp.d);
        }
        
        public nsoftware.core.j2cs.ipw61s e0()
        {
            nsoftware.core.j2cs.ipw61s result = this.password;
            return result;
        }
        
        public void t(nsoftware.core.j2cs.ipw61s value)
        {
            this.account = ((value != null) ? value : ipw61bp.d);
        }
        
        public nsoftware.core.j2cs.ipw61s eu()
        {
            nsoftware.core.j2cs.ipw61s result = this.account;
            return result;
        }
        
        /// <summary>
        /// Stores the directory. When f5() is true it also runs action 16 at once, sending CDUP for
        /// ".." and CWD otherwise. When f5() is false the value is only stored.
        /// </summary>
        public void aa(nsoftware.core.j2cs.ipw61s value)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.remoteDirectory = ((value != null) ? value : ipw61bp.d);
                if (this.f5())
                {
                    this.DoAction(16);
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// When f5() is true, sends PWD and keeps the text between the first two double quotes of
        /// the reply. Any exception, including one from an error reply or a reply without quotes,
        /// leaves an empty remoteDirectory. When f5() is false the stored value is returned
        /// unchanged.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s en()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            nsoftware.core.j2cs.ipw61s result;
            try
            {
                if (this.f5())
                {
                    try
                    {
                        this.DoAction(17);
                        // Example: for 257 "/pub" is current, start is the index just past the
                        // first quote and end is the index of the second quote, giving /pub.
                        int start = base.f.j("\"") + 1;
                        int end = base.f.n("\"", start);
                        this.remoteDirectory = nsoftware.core.j2cs.ipw61s.e(base.f.d(start, end));
                    }
                    catch (global::System.Exception)
                    {
                        this.remoteDirectory = nsoftware.core.j2cs.ipw61s.e(string.Empty);
                    }
                }
                result = this.remoteDirectory;
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
            return result;
        }
        
        /// <summary>
        /// Used as the argument of most file commands; null becomes ipw61bp.d.
        /// </summary>
        public void y(nsoftware.core.j2cs.ipw61s value)
        {
            this.remoteFile = ((value != null) ? value : ipw61bp.d);
        }
        
        public nsoftware.core.j2cs.ipw61s eh()
        {
            nsoftware.core.j2cs.ipw61s result = this.remoteFile;
            return result;
        }
        
        /// <summary>
        /// Reads fixed positions of a YYYYMMDDhhmmss text: 0–4 year, 4–6 month, 6–8 day, 8–10 hour,
        /// 10–12 minute, and everything from 12 on as seconds, so a fractional suffix such as ".5"
        /// makes int.Parse throw. The DateTime has Unspecified kind, which ToLocalTime treats as
        /// UTC. The result is then printed in the current culture's default format.
        /// </summary>
        private nsoftware.core.j2cs.ipw61s FormatModifiedTime(nsoftware.core.j2cs.ipw61s timestamp)
        {
            global::System.DateTime value = new global::System.DateTime(int.Parse(timestamp.d(0, 4)), int.Parse(timestamp.d(4, 6)), int.Parse(timestamp.d(6, 8)), int.Parse(timestamp.d(8, 10)), int.Parse(timestamp.d(10, 12)), int.Parse(timestamp.o(12)));
            nsoftware.core.j2cs.ipw61s result = nsoftware.core.j2cs.ipw61s.e(value.ToLocalTime().ToString());
            return result;
        }
        
        /// <summary>
        /// Sends MDTM for remoteFile and formats the reply text after its first four characters.
        /// Any exception, whether from the command, an error reply or parsing, yields ipw61bp.d
        /// instead of being thrown.
        /// </summary>
        public nsoftware.core.j2cs.ipw61s ey()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            nsoftware.core.j2cs.ipw61s result;
            try
            {
                this.DoAction(19);
                result = this.FormatModifiedTime(nsoftware.core.j2cs.ipw61s.e(base.f.o(4)));
            }
            catch (global::System.Exception)
            {
                result = ipw61bp.d;
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
            return result;
        }
        
        /// <summary>
        /// Sends SIZE and parses everything after the first four characters, so a reply "213 1024"
        /// gives 1024. Any failure returns 0, which a caller cannot tell apart from an empty file.
        /// </summary>
        public long e4()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            long result;
            try
            {
                this.DoAction(20);
                result = long.Parse(base.f.o(4));
            }
            catch (global::System.Exception)
            {
                result = 0;
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
            return result;
        }
        
        public virtual void cg(bool value)
        {
            this.passiveMode = value;
        }
        
        public bool eo()
        {
            bool result = this.passiveMode;
            return result;
        }
        
        public void cy(int mode)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.f5())
                {
                    if (mode == 1)
                    {
                        this.DoAction(14);
                    }
                    else if (mode == 2)
                    {
                        this.DoAction(15);
                    }
                }
                this.i = mode;
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        public int ev()
        {
            int result = this.i;
            return result;
        }
        
        public nsoftware.core.j2cs.ipw61s el()
        {
            nsoftware.core.j2cs.ipw61s result = this.restartOffset;
            return result;
        }
        
        /// <summary>
        /// A null or empty offset becomes "0", the one value that suppresses REST.
        /// </summary>
        public void x(nsoftware.core.j2cs.ipw61s value)
        {
            this.restartOffset = ((value == null || value.s() == 0) ? nsoftware.core.j2cs.ipw61s.e("0") : value);
        }
        
        public nsoftware.core.j2cs.ipw61s e1()
        {
            nsoftware.core.j2cs.ipw61s result = this.portRange;
            return result;
        }
        
        public void ae(nsoftware.core.j2cs.ipw61s value)
        {
            this.portRange = ((value == null) ? ipw61bp.d : value);
        }
        
        /// <summary>
        /// Asks the server for a passive endpoint, parses host and port from the reply, and builds
        /// a new data connection to it. It then sends REST if needed and the transfer command, with
        /// connectDataFirst deciding whether that comes before or after the connect. It returns
        /// once the data connection reports d, or once f5() is false, with the transfer command's
        /// reply read.
        /// </summary>
        private void OpenPassiveTransfer(nsoftware.core.j2cs.ipw61s command)
        {
            this.SendCommand(nsoftware.core.j2cs.ipw61s.e(this.useEpsv ? "EPSV" : "PASV"), false);
            // The scan starts after the four-character reply prefix: start moves forward to the
            // first digit, end moves back to the last digit, and end++ makes end exclusive. If end
            // reaches start, 141 is thrown.
            int start = 4;
            int end = base.f.s() - 1;
            while (!char.IsDigit(base.f.p(start)))
            {
                start++;
                if (start >= base.f.s())
                {
                    break;
                }
            }
            while (!char.IsDigit(base.f.p(end)))
            {
                end--;
                if (end <= start)
                {
                    throw new ipw61d7(141, nsoftware.core.j2cs.ipw61s.e("PASV reply does not contain host or port."));
                }
            }
            end++;
            nsoftware.core.j2cs.ipw61s host;
            int port;
            // EPSV: only the digits are used, as the port. Example: "(|||6446|)" leaves start and
            // end around 6446, so the port is 6446 and the host comes from f6().
            if (this.useEpsv)
            {
                host = this.f6();
                try
                {
                    port = int.Parse(base.f.d(start, end));
                }
                catch (global::System.FormatException)
                {
                    throw new ipw61d7(141);
                }
            }
            else
            {
                // PASV needs at least six comma-separated numbers, otherwise 141 is thrown. The
                // first four, joined with dots, form the host, and the next two give the port as
                // p1*256+p2, so 19,137 gives 19*256+137 = 5001.
                nsoftware.core.j2cs.ipw61a parts = new nsoftware.core.j2cs.ipw61a(nsoftware.core.j2cs.ipw61s.e(base.f.d(start, end)), nsoftware.core.j2cs.ipw61s.e(","));
                if (parts.f() < 6)
                {
                    throw new ipw61d7(141);
                }
                nsoftware.core.j2cs.ipw61r address = new nsoftware.core.j2cs.ipw61r();
                for (int index = 0; index < 3; index++)
                {
                    address.i(nsoftware.core.j2cs.ipw61s.c(parts.e())).i(".");
                }
                address.i(nsoftware.core.j2cs.ipw61s.c(parts.e()));
                host = (this.useRemoteHostForPassive ? this.f6() : address.g());
                try
                {
                    port = int.Parse(nsoftware.core.j2cs.ipw61s.c(parts.e())) * 256 + int.Parse(nsoftware.core.j2cs.ipw61s.c(parts.e()));
                }
                catch (global::System.FormatException)
                {
                    throw new ipw61d7(141);
                }
            }
            // The new data connection copies fields d and e from this object. It also takes the
            // values of hb, gq, g9, gz, g3, gp, g6 and g4 along with the parsed host and port.
            this.dataConnection = new ipw61c1(this, base.s);
            ((ipw61b6)this.dataConnection).d = ((ipw61b6)this).d;
            ((ipw61b6)this.dataConnection).e = base.e;
            this.dataConnection.af(this.hb());
            this.dataConnection.bo(this.gq());
            this.dataConnection.bq(host);
            this.dataConnection.dv(port);
            this.dataConnection.dt(this.g9());
            this.dataConnection.br(this.gz());
            this.dataConnection.dr(this.g3());
            this.dataConnection.bm(this.gp());
            this.dataConnection.bn(this.g6());
            this.dataConnection.d6(this.g4());
            // With connectDataFirst off, REST and the transfer command go out before the data
            // socket is opened. The command is passed to bk and logged rather than sent through
            // SendCommand, so its reply is read later.
            if (!this.connectDataFirst)
            {
                if ((this.currentAction == 5 || this.currentAction == 4) && !this.restartOffset.g("0"))
                {
                    this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("REST "), this.restartOffset), false);
                    // Clearing base.f after REST keeps the later reply read from mistaking REST's
                    // reply for the transfer command's.
                    base.f = null;
                }
                this.bk(nsoftware.core.j2cs.ipw61s.l(command, ipw61bp.g));
                this.h8(0, command);
            }
            try
            {
                this.dataConnection.cj(false);
                this.dataConnection.iz(true, false);
                // base.f is cleared once the data connection is open, so that the wait loop and
                // the finally block read the transfer command's reply.
                base.f = null;
                if (this.connectDataFirst)
                {
                    if ((this.currentAction == 5 || this.currentAction == 4) && !this.restartOffset.g("0"))
                    {
                        this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("REST "), this.restartOffset), false);
                        base.f = null;
                    }
                    this.bk(nsoftware.core.j2cs.ipw61s.l(command, ipw61bp.g));
                    this.h8(0, command);
                }
                // Waits for dataConnection.d while f5() holds. Each pass calls hc() and reads a
                // reply if none is held, so an error reply from the server ends the wait by
                // throwing from SendCommand.
                while (this.f5() && !this.dataConnection.d)
                {
                    this.hc();
                    if (base.f == null)
                    {
                        this.SendCommand(null, true);
                    }
                }
            }
            finally
            {
                // If no reply has been read yet, one is read here. After a normal return base.f
                // therefore holds a 1xx, 2xx or 3xx reply to the transfer command.
                if (base.f == null)
                {
                    this.SendCommand(null, false);
                }
            }
        }
        
        /// <summary>
        /// Opens a listener on a local port taken from portRange and announces it with PORT. It
        /// then sends REST if needed and the transfer command, and accepts the server's incoming
        /// data connection. The listener is closed afterwards in every case.
        /// </summary>
        private void OpenActiveTransfer(nsoftware.core.j2cs.ipw61s command)
        {
            nsoftware.core.j2cs.ipw61n listener = null;
            try
            {
                try
                {
                    global::System.Net.IPAddress localAddress = nsoftware.core.j2cs.ipw61h.b(this.gq());
                    // A range with no parsable entries counts 0. NextPort then returns 0 and one
                    // listener is created on that value, with no retry.
                    if (ipw61d3.CountPorts(this.portRange) == 0)
                    {
                        this.lastPort = ipw61d3.NextPort(this.portRange, this.lastPort);
                        listener = new nsoftware.core.j2cs.ipw61n(this.lastPort, 50, localAddress);
                    }
                    else
                    {
                        // Otherwise up to CountPorts attempts step through the range, skipping
                        // ports whose listener constructor throws. Example: "5000-5002" with
                        // lastPort 5000 tries 5001, 5002, then wraps to 5000. If every attempt
                        // fails, 147 is thrown.
                        for (int attempt = 0; attempt < ipw61d3.CountPorts(this.portRange); attempt++)
                        {
                            if (listener != null)
                            {
                                break;
                            }
                            this.lastPort = ipw61d3.NextPort(this.portRange, this.lastPort);
                            try
                            {
                                listener = new nsoftware.core.j2cs.ipw61n(this.lastPort, 50, localAddress);
                            }
                            catch (global::System.Exception)
                            {
                            }
                        }
                        if (listener == null)
                        {
                            throw new ipw61d7(147, nsoftware.core.j2cs.ipw61s.e("Port Range contains no valid unused ports."));
                        }
                    }
                    listener.b(100);
                    // The PORT argument is each dot-separated part of the local address followed
                    // by a comma, then the port split into high and low bytes. Port 5001 adds
                    // "19,137".
                    nsoftware.core.j2cs.ipw61a addressParts = new nsoftware.core.j2cs.ipw61a(nsoftware.core.j2cs.ipw61s.e(localAddress.ToString()), nsoftware.core.j2cs.ipw61s.e("."));
                    nsoftware.core.j2cs.ipw61r portArgument = new nsoftware.core.j2cs.ipw61r();
                    while (addressParts.g())
                    {
                        portArgument.i(nsoftware.core.j2cs.ipw61s.c(nsoftware.core.j2cs.ipw61s.l(addressParts.e(), nsoftware.core.j2cs.ipw61s.e(","))));
                    }
                    int port = listener.d();
                    portArgument.j((object)(port / 256)).i(",").j((object)(port % 256));
                    this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("PORT "), portArgument.g()), false);
                    if ((this.currentAction == 5 || this.currentAction == 4) && !this.restartOffset.g("0"))
                    {
                        this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("REST "), this.restartOffset), false);
                        base.f = null;
                    }
                    this.bk(nsoftware.core.j2cs.ipw61s.l(command, ipw61bp.g));
                    this.h8(0, command);
                    base.f = null;
                    // Accepts the incoming connection while f5() holds and base a stays null. An
                    // ipw61m from the accept leads to hc() and a reply check, so an error reply
                    // ends the wait by throwing.
                    while (this.f5() && ((ipw61b6)this).a == null)
                    {
                        try
                        {
                            global::System.Net.Sockets.Socket socket = listener.e();
                            this.dataConnection = new ipw61c1(this, socket, base.s);
                            ((ipw61b6)this.dataConnection).d = ((ipw61b6)this).d;
                            ((ipw61b6)this.dataConnection).e = base.e;
                            this.dataConnection.af(this.hb());
                            this.dataConnection.gm();
                            break;
                        }
                        catch (nsoftware.core.j2cs.ipw61m)
                        {
                            nsoftware.core.j2cs.ipw61g.d(base.s);
                            try
                            {
                                this.hc();
                                if (base.f == null)
                                {
                                    this.SendCommand(null, true);
                                }
                            }
                            finally
                            {
                                nsoftware.core.j2cs.ipw61g.c(base.s);
                            }
                        }
                    }
                    // Reads the transfer command's reply if the accept loop did not.
                    if (base.f == null)
                    {
                        this.SendCommand(null, false);
                    }
                }
                catch (ipw61bn ex)
                {
                    // ipw61bn errors pass through unchanged; every other exception becomes
                    // ipw61d7(700) carrying its message.
                    throw ex;
                }
                catch (global::System.Exception ex2)
                {
                    throw new ipw61d7(700, nsoftware.core.j2cs.ipw61s.e(ex2.Message));
                }
            }
            finally
            {
                // The listener is closed whether the transfer succeeded or failed; an IOException
                // from closing it is ignored.
                if (listener != null)
                {
                    try
                    {
                        listener.c();
                    }
                    catch (global::System.IO.IOException)
                    {
                    }
                }
            }
        }
        
        /// <summary>
        /// Chooses the mode from passiveMode. On success both paths leave dataConnection set and a
        /// 1xx, 2xx or 3xx reply in base.f.
        /// </summary>
        private void OpenDataTransfer(nsoftware.core.j2cs.ipw61s command)
        {
            if (this.passiveMode)
            {
                this.OpenPassiveTransfer(command);
            }
            else
            {
                this.OpenActiveTransfer(command);
            }
        }
        
        /// <summary>
        /// Checks the overwrite rule and that a remote file is named (146 otherwise), then opens a
        /// RETR transfer and runs it with eb(). The server's final reply is read in finally, even
        /// when the transfer fails.
        /// </summary>
        private void Download()
        {
            if (!this.overwrite && base.g.s() > 0 && new nsoftware.core.j2cs.ipw61t(nsoftware.core.j2cs.ipw61s.c(base.g)).i())
            {
                throw new ipw61d7(144);
            }
            if (this.remoteFile.s() == 0)
            {
                throw new ipw61d7(146);
            }
            this.OpenDataTransfer(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("RETR "), this.remoteFile));
            this.dataConnection.g = base.g;
            try
            {
                // The restart offset goes to dataConnection.c. A value that is not a valid long is
                // ignored, and c is left as it was.
                this.dataConnection.c = long.Parse(nsoftware.core.j2cs.ipw61s.c(this.restartOffset));
            }
            catch (global::System.Exception)
            {
            }
            this.dataConnection.bh(65536);
            this.dataConnection.ds(65536);
            try
            {
                this.dataConnection.eb();
                // An error that the data connection stored during eb() is rethrown here; the
                // finally block still reads the server's reply first.
                if (this.dataConnection.e != null)
                {
                    throw this.dataConnection.e;
                }
            }
            finally
            {
                this.SendCommand(null, false);
            }
        }
        
        /// <summary>
        /// Chooses STOU for 13, STOR for 5 or APPE for 12, and requires remoteFile for the latter
        /// two. It opens the transfer, passes the restart offset as dataConnection.op, and sends
        /// the data with hv.
        /// </summary>
        private void Upload(int action)
        {
            nsoftware.core.j2cs.ipw61s command = null;
            if (action == 13)
            {
                command = nsoftware.core.j2cs.ipw61s.e("STOU");
            }
            else
            {
                if (this.remoteFile.s() == 0)
                {
                    throw new ipw61d7(146);
                }
                if (action == 5)
                {
                    command = nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("STOR "), this.remoteFile);
                }
                else if (action == 12)
                {
                    command = nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("APPE "), this.remoteFile);
                }
            }
            this.OpenDataTransfer(command);
            this.dataConnection.g = base.g;
            try
            {
                this.dataConnection.op = long.Parse(nsoftware.core.j2cs.ipw61s.c(this.restartOffset));
            }
            catch (global::System.Exception)
            {
            }
            // ek and es bracket the upload for the owner. es runs only when the transfer and its
            // final reply both succeed, because it follows the finally block.
            this.ek();
            try
            {
                this.dataConnection.bi(65536);
                // hv receives 2 and whether the type is ASCII (i == 1).
                this.dataConnection.hv(2, this.i == 1);
            }
            finally
            {
                // The data connection is closed before the final reply is read, in every case.
                this.CloseDataConnection();
                this.SendCommand(null, false);
            }
            this.es();
        }
        
        /// <summary>
        /// Closes the data connection if there is one, under base.s, ignoring any ipw61bn from iz.
        /// dataConnection is not set to null here.
        /// </summary>
        private void CloseDataConnection()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (this.dataConnection != null)
                {
                    try
                    {
                        this.dataConnection.iz(false, false);
                    }
                    catch (ipw61bn)
                    {
                    }
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// Sends NLST for 8 or LIST for 9, adding " remoteFile" when a name is set, and marks the
        /// data connection with ct(2) or ct(3). Any other action value sends nothing.
        /// </summary>
        private void ListDirectory(int action)
        {
            // In binary mode (2) the type is switched to ASCII for the listing and switched back
            // in finally.
            bool switchedToAscii = this.i == 2;
            try
            {
                if (switchedToAscii)
                {
                    this.cy(1);
                }
                if (action != 8)
                {
                    if (action == 9)
                    {
                        this.OpenDataTransfer(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("LIST"), (this.remoteFile.s() > 0) ? nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e(" "), this.remoteFile) : ipw61bp.d));
                        this.dataConnection.ct(3);
                    }
                }
                else
                {
                    this.OpenDataTransfer(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("NLST"), (this.remoteFile.s() > 0) ? nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e(" "), this.remoteFile) : ipw61bp.d));
                    this.dataConnection.ct(2);
                }
            }
            finally
            {
                // A reply already starting with 4 or 5 is not read again; otherwise the final
                // listing reply is read. The previous type is restored even if the listing throws.
                if (base.f == null || (!base.f.k("4") && !base.f.k("5")))
                {
                    this.SendCommand(null, false);
                }
                if (switchedToAscii)
                {
                    this.cy(2);
                }
            }
        }
        
        /// <summary>
        /// When f5() is false it connects with gm() and reads the server greeting. It then sends
        /// USER, PASS and ACCT in that order, skipping empty ones. Each reply must start with 1, 2
        /// or 3, or SendCommand throws and the remaining commands are not sent.
        /// </summary>
        private void Logon()
        {
            if (!this.f5())
            {
                this.h8(2, nsoftware.core.j2cs.ipw61s.e("Connecting to FTP server."));
                this.gm();
                this.SendCommand(null, false);
            }
            if (this.user.s() > 0)
            {
                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("USER "), this.user), false);
            }
            if (this.password.s() > 0)
            {
                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("PASS "), this.password), false);
            }
            if (this.account.s() > 0)
            {
                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("ACCT "), this.account), false);
            }
            // Re-sends the stored transfer type. DoAction lets this nested TYPE command run
            // because currentAction 2 is on its list of interruptible actions.
            this.cy(this.i);
        }
        
        /// <summary>
        /// When the control connection is marked disconnected, the data connection is closed as
        /// well.
        /// </summary>
        public void ch(bool connected)
        {
            base.ch(connected);
            if (!connected)
            {
                this.CloseDataConnection();
            }
        }
        
        /// <summary>
        /// Acts only when f5() is true. Failures of QUIT are swallowed, and n(null) and ch(false)
        /// always run, so the data connection is closed too.
        /// </summary>
        private void Logoff()
        {
            if (this.f5())
            {
                try
                {
                    try
                    {
                        this.h8(2, nsoftware.core.j2cs.ipw61s.e("Forcing disconnection from FTP server."));
                        this.SendCommand(nsoftware.core.j2cs.ipw61s.e("QUIT"), false);
                    }
                    catch (ipw61bn)
                    {
                    }
                }
                finally
                {
                    this.n(null);
                    this.ch(false);
                }
            }
        }
        
        /// <summary>
        /// Only one caller runs base.bj at a time: others spin on hc() until busyReading clears.
        /// The flag is reset in finally, so an exception in base.bj does not leave it set.
        /// </summary>
        internal override void bj()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                while (this.busyReading)
                {
                    this.hc();
                }
                try
                {
                    this.busyReading = true;
                    base.bj();
                }
                finally
                {
                    this.busyReading = false;
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// Closes the data connection before sending anything, writes a fixed four-byte sequence
        /// through d5, then sends ABOR and reads its reply. DoAction skips its own
        /// CloseDataConnection for action 1 because this method has already done it.
        /// </summary>
        private void Abort()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                this.CloseDataConnection();
                byte[] interrupt = new byte[] { 255, 244, 255, 242 };
                this.d5(interrupt);
                this.SendCommand(nsoftware.core.j2cs.ipw61s.e("ABOR"), false);
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// Null becomes ipw61bp.d; action 18 then sends the text through SendCommand, which applies
        /// the usual reply checks.
        /// </summary>
        public void u(nsoftware.core.j2cs.ipw61s command)
        {
            this.rawCommand = ((command != null) ? command : ipw61bp.d);
            this.DoAction(18);
        }
        
        /// <summary>
        /// Applies cy to this connection and then to the data connection if present; action 0 ends
        /// up here.
        /// </summary>
        internal override void cy()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                base.cy();
                if (this.dataConnection != null)
                {
                    this.dataConnection.cy();
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// True only when no action is running.
        /// </summary>
        public bool ef()
        {
            bool result = this.currentAction == 0;
            return result;
        }
        
        public void cx(int action)
        {
            this.DoAction(action);
        }
        
        /// <summary>
        /// Runs one action under two base.s brackets. The first checks whether the action may start
        /// and claims currentAction. The second runs the command, settles which error to throw, and
        /// restores currentAction.
        /// </summary>
        private void DoAction(int action)
        {
            if (action == 0)
            {
                this.cy();
            }
            else
            {
                int previousAction = this.currentAction;
                nsoftware.core.j2cs.ipw61g.d(base.s);
                try
                {
                    // An abort when f5() is false or nothing is running does nothing.
                    if (action == 1)
                    {
                        if (!this.f5() || this.currentAction == 0)
                        {
                            return;
                        }
                    }
                    // While busy, only 14, 15 and 1 are accepted, and anything else throws 143.
                    // Even those return quietly unless the running action is 2, 4, 5, 8, 9, 12 or
                    // 13.
                    if (this.currentAction != 0)
                    {
                        if (action != 14 && action != 15 && action != 1)
                        {
                            throw new ipw61d7(143);
                        }
                        if (this.currentAction != 2 && this.currentAction != 5 && this.currentAction != 12 && this.currentAction != 13 && this.currentAction != 4 && this.currentAction != 8 && this.currentAction != 9)
                        {
                            return;
                        }
                    }
                    this.e6();
                    // Actions other than logon, logoff and abort first run action 2 when f5() is
                    // false. That nested call restores currentAction to 0 before this call claims
                    // it.
                    if (!this.f5() && action != 2 && action != 3 && action != 1)
                    {
                        this.DoAction(2);
                    }
                    this.currentAction = action;
                }
                finally
                {
                    nsoftware.core.j2cs.ipw61g.c(base.s);
                }
                nsoftware.core.j2cs.ipw61g.d(base.s);
                try
                {
                    ipw61bn error = null;
                    try
                    {
                        switch (action)
                        {
                            case 1:
                                this.Abort();
                                break;
                            case 2:
                                this.Logon();
                                break;
                            case 3:
                                this.Logoff();
                                break;
                            case 4:
                                this.Download();
                                break;
                            case 5:
                            case 12:
                            case 13:
                                this.Upload(action);
                                break;
                            case 6:
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("DELE "), this.remoteFile), false);
                                break;
                            case 7:
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("RNFR "), this.remoteFile), false);
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("RNTO "), this.renameTarget), false);
                                break;
                            case 8:
                            case 9:
                                this.ListDirectory(action);
                                break;
                            case 10:
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("MKD "), this.remoteFile), false);
                                break;
                            case 11:
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("RMD "), this.remoteFile), false);
                                break;
                            case 14:
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.e("TYPE A"), false);
                                break;
                            case 15:
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.e("TYPE I"), false);
                                break;
                            case 16:
                                if (this.remoteDirectory.g(".."))
                                {
                                    this.SendCommand(nsoftware.core.j2cs.ipw61s.e("CDUP"), false);
                                }
                                else
                                {
                                    this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("CWD "), this.remoteDirectory), false);
                                }
                                break;
                            case 17:
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.e("PWD"), false);
                                break;
                            case 19:
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("MDTM "), this.remoteFile), false);
                                break;
                            case 20:
                                this.SendCommand(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("SIZE "), this.remoteFile), false);
                                break;
                            case 18:
                                this.SendCommand(this.rawCommand, false);
                                break;
                        }
                    }
                    catch (ipw61bn caught)
                    {
                        error = caught;
                    }
                    // Abort has already closed the data connection, so only other actions close it
                    // here, whether they succeeded or failed.
                    if (action != 1)
                    {
                        this.CloseDataConnection();
                    }
                    // An error recorded in base a replaces the one caught from the action.
                    if (((ipw61b6)this).a != null)
                    {
                        error = ((ipw61b6)this).a;
                    }
                    // currentAction 1 here means an abort took over during this action. The
                    // interrupted action reports ipw61d7(148), while the abort call itself reports
                    // no error.
                    if (this.currentAction == 1)
                    {
                        error = ((action == 1) ? null : new ipw61d7(148));
                    }
                    try
                    {
                        if (error != null)
                        {
                            // An error with code 201 also triggers iz(false, true) before it is
                            // rethrown; a failure of that call is ignored.
                            if (error.b() == 201)
                            {
                                try
                                {
                                    this.iz(false, true);
                                }
                                catch (ipw61bn)
                                {
                                }
                            }
                            throw error;
                        }
                    }
                    finally
                    {
                        // Normally the previous value is restored: 0 for a top-level call, or the
                        // outer action for a nested call such as TYPE inside Logon. After an abort
                        // the interrupted action resets it to 0, while the abort call leaves 1 for
                        // that action to see. f8 runs in every case.
                        if (this.currentAction != 1)
                        {
                            this.currentAction = previousAction;
                        }
                        else if (action != 1)
                        {
                            this.currentAction = 0;
                        }
                        this.f8();
                    }
                }
                finally
                {
                    nsoftware.core.j2cs.ipw61g.c(base.s);
                }
            }
        }
        
        /// <summary>
        /// Sums the sizes of the comma-separated entries after trimming each one. The forms are
        /// "n", "-n" for 1 through n, "a-b", and "a-" for a through 65535, and entries that fail to
        /// parse are skipped. Example: "5000-5009, 6000" gives 10 + 1 = 11. Overlapping entries are
        /// counted twice.
        /// </summary>
        private static int CountPorts(nsoftware.core.j2cs.ipw61s range)
        {
            nsoftware.core.j2cs.ipw61a entries = new nsoftware.core.j2cs.ipw61a(range, nsoftware.core.j2cs.ipw61s.e(","));
            int count = 0;
            while (entries.a5())
            {
                nsoftware.core.j2cs.ipw61s entry = entries.e().r();
                int low = 0;
                int high = 0;
                int dash = entry.x('-');
                try
                {
                    if (dash == -1)
                    {
                        low = (high = int.Parse(nsoftware.core.j2cs.ipw61s.c(entry)));
                    }
                    else if (dash == 0)
                    {
                        low = 1;
                        high = int.Parse(entry.o(1));
                    }
                    else if (dash < entry.s() - 1)
                    {
                        low = int.Parse(entry.d(0, dash));
                        high = int.Parse(entry.o(dash + 1));
                    }
                    else
                    {
                        low = int.Parse(entry.d(0, dash));
                        high = 65535;
                    }
                }
                catch (global::System.Exception)
                {
                    continue;
                }
                count += high - low + 1;
            }
            int result = count;
            return result;
        }
        
        /// <summary>
        /// Picks the port after previous. If previous lies in an entry with low &lt;= previous &lt;
        /// high, it returns previous + 1. Otherwise it returns the lowest start among entries
        /// ending above previous, else the lowest start of all entries (a wrap), else 0. Example:
        /// for "5000-5002", previous 0 gives 5000, 5000 gives 5001, and 5002 wraps to 5000.
        /// </summary>
        private static int NextPort(nsoftware.core.j2cs.ipw61s range, int previous)
        {
            nsoftware.core.j2cs.ipw61a entries = new nsoftware.core.j2cs.ipw61a(range, nsoftware.core.j2cs.ipw61s.e(","));
            int nextLow = 65536;
            int lowest = 65536;
            while (entries.a5())
            {
                nsoftware.core.j2cs.ipw61s entry = entries.e().r();
                int low = 0;
                int high = 0;
                int dash = entry.x('-');
                try
                {
                    if (dash == -1)
                    {
                        low = (high = int.Parse(nsoftware.core.j2cs.ipw61s.c(entry)));
                    }
                    else if (dash == 0)
                    {
                        low = 1;
                        high = int.Parse(entry.o(1));
                    }
                    else if (dash < entry.s() - 1)
                    {
                        low = int.Parse(entry.d(0, dash));
                        high = int.Parse(entry.o(dash + 1));
                    }
                    else
                    {
                        low = int.Parse(entry.d(0, dash));
                        high = 65535;
                    }
                }
                catch (global::System.Exception)
                {
                    continue;
                }
                // A single-port entry has low == high, so it is only chosen through nextLow or
                // lowest, never through previous + 1.
                if (previous < high)
                {
                    if (low <= previous)
                    {
                        int result = previous + 1;
                        return result;
                    }
                    if (low < nextLow)
                    {
                        nextLow = low;
                    }
                }
                if (low < lowest)
                {
                    lowest = low;
                }
            }
            int result2 = (nextLow < 65536) ? nextLow : ((lowest < 65536) ? lowest : 0);
            return result2;
        }
        
        /// <summary>
        /// Forwards value, code and text to owner.ae; extra is not passed on.
        /// </summary>
        public override void db(nsoftware.core.j2cs.ipw61s value, int code, nsoftware.core.j2cs.ipw61s text, nsoftware.core.j2cs.ipw61s extra)
        {
            if (this.owner != null)
            {
                this.owner.ae(value, code, text);
            }
        }
        
        /// <summary>
        /// Logging hook: SendCommand passes 0 for sent commands and 1 for received lines, and notes
        /// use 2. Nothing is forwarded once base a is set or when there is no owner.
        /// </summary>
        public virtual void h8(int direction, nsoftware.core.j2cs.ipw61s message)
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (((ipw61b6)this).a == null && this.owner != null)
                {
                    this.owner.af(direction, message);
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// Tells the owner through af() that an upload is starting, unless base a is set.
        /// </summary>
        public virtual void ek()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (((ipw61b6)this).a == null && this.owner != null)
                {
                    this.owner.af();
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// Passes each data block to owner.ae(count, data); unlike h8, ek and es it does not take
        /// the base.s bracket.
        /// </summary>
        public override void cx(long count, byte[] data)
        {
            if (((ipw61b6)this).a == null && this.owner != null)
            {
                this.owner.ae(count, data);
            }
        }
        
        /// <summary>
        /// Tells the owner through ae() that an upload has finished; Upload calls it only after a
        /// successful final reply.
        /// </summary>
        public virtual void es()
        {
            nsoftware.core.j2cs.ipw61g.d(base.s);
            try
            {
                if (((ipw61b6)this).a == null && this.owner != null)
                {
                    this.owner.ae();
                }
            }
            finally
            {
                nsoftware.core.j2cs.ipw61g.c(base.s);
            }
        }
        
        /// <summary>
        /// Forwards all five values to owner.ae when base a is null and an owner exists.
        /// </summary>
        public virtual void lb(nsoftware.core.j2cs.ipw61s first, nsoftware.core.j2cs.ipw61s second, bool flag, long length, nsoftware.core.j2cs.ipw61s last)
        {
            if (((ipw61b6)this).a == null && this.owner != null)
            {
                this.owner.ae(first, second, flag, length, last);
            }
        }
        
        /// <summary>
        /// Reports completion to the owner: a null error is sent as code 0 with "OK", otherwise the
        /// error's b() code and da() text are sent.
        /// </summary>
        public override void de(ipw61bn error)
        {
            if (((ipw61b6)this).a == null && this.owner != null)
            {
                if (error != null)
                {
                    this.owner.ae(error.b(), error.da());
                }
                else
                {
                    this.owner.ae(0, nsoftware.core.j2cs.ipw61s.e("OK"));
                }
            }
        }
    }
}
