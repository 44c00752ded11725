/*
 * Runs an NNTP news client over the connection logic inherited from ipw61bw, with results passed
 * on to an optional ipw61b0 owner. Each public action method goes through cx to RunAction, which
 * allows one action at a time, connects on demand, and sends a command through r, which checks
 * reply codes. For multi-line replies, ReceiveResponse pumps incoming data until cz has seen the
 * terminating "." line. cz uses receiveMode to choose what to do with each chunk: parse article
 * headers, unstuff body lines, or parse LIST/NEWGROUPS, XOVER and XPAT lines. Parsed values land
 * in the article fields, and the forwarding methods at the end pass events to the owner. Those
 * forwarders go quiet once an error is pending in ((ipw61b6)this).a; the work is coordinated
 * through ipw61g.d/ipw61g.c on base.s.
 */
namespace nsoftware.core
{
    using System;
    using global::nsoftware.core.j2cs;
    internal class ipw61er : ipw61bw
    {
        /// <summary>
        /// Number of the action RunAction is running, or 0 when idle; es reports idle from this,
        /// and RunAction refuses a second action while it is non-zero.
        /// </summary>
        private int currentAction;

        /// <summary>
        /// Tells cz how to treat incoming data: 0 passes it to the base, 1 parses article headers,
        /// 2 handles body lines, and 3, 4 and 5 parse LIST/NEWGROUPS, XOVER and XPAT lines. cz sets
        /// it back to 0 at the terminating line, which ends the loop in ReceiveResponse.
        /// </summary>
        private int receiveMode;

        private int limit;

        /// <summary>
        /// Passed to the header encoders in PostArticle with every header it builds; cv clamps
        /// negative values to 0.
        /// </summary>
        private int maxHeaderLength = 1000;

        private int firstArticle;

        private int lastArticle;

        private int articleCount;

        private int bodyLength;

        private ipw61s from;

        private ipw61s replyTo;

        private ipw61s subject;

        private ipw61s newsgroups;

        private ipw61s references;

        private ipw61s organization;

        private ipw61s otherHeaders;

        private ipw61s rawCommand;

        /// <summary>
        /// Built by cz as "Name: value" lines plus ipw61bp.g only after PrepareArticle allocated
        /// it; a null value makes e0 return ipw61bp.d.
        /// </summary>
        private j2cs.ipw61r articleHeaders;

        /// <summary>
        /// Holds the outgoing body set through al, or the received body when PrepareArticle
        /// allocated it; PostArticle streams it to the server when non-null.
        /// </summary>
        private ipw61j articleText;

        private ipw61s user = ipw61s.e("");

        private ipw61s password = ipw61s.e("");

        private ipw61s currentGroup = ipw61s.e("");

        private ipw61s currentArticle = ipw61s.e("");

        private ipw61s headerName = ipw61s.e("");

        private ipw61s newGroupsSince = ipw61s.e("000101 000000");

        private ipw61s overviewRange = ipw61s.e("-");

        private ipw61s searchHeader = ipw61s.e("");

        private ipw61s searchPattern = ipw61s.e("");

        private ipw61s searchRange = ipw61s.e("");

        /// <summary>
        /// Gathers the pieces of one reply line in the line-oriented modes 3 to 5, until a chunk
        /// marked complete arrives.
        /// </summary>
        private ipw61j lineBuffer = new ipw61j();

        /// <summary>
        /// Receives all events; it stays null when the component is not an ipw61b0, and every
        /// forwarding method then does nothing.
        /// </summary>
        private ipw61b0 owner;

        /// <summary>
        /// True when the next body chunk in mode 2 starts a new line, so only a leading "." at a
        /// real line start is treated as dot-stuffing or the end marker.
        /// </summary>
        private bool atLineStart;

        /// <summary>
        /// wc gathers the Date header and wd the Message-ID header while cz parses headers; ek and
        /// ew expose them.
        /// </summary>
        internal ipw61s wc;

        internal ipw61s wd;

        public ipw61er(object component, object context)
            : base(component, context)
        {
            if (component is ipw61b0)
                owner = (ipw61b0)component;
            try
            {
                // Any ipw61bn thrown by these three base setters is swallowed, so the object is
                // still created with the defaults below.
                bh(5000);
                ds(5000);
                // Picks the well-known NNTP ports: 563, used for NNTP over TLS, when the component
                // is an ipw61bs, and 119, plain NNTP, otherwise.
                dv(component is ipw61bs ? 563 : 119);
            }
            catch (ipw61bn)
            {
            }
            d7(ipw61bp.k);
            // Starts with every article field set to an empty value, so getters never return null
            // before the first action.
            ResetArticle();
        }

        protected internal override ipw61s c9(ipw61en setting)
        {
            ipw61s result;
            // Handles the "MaxHeaderLength" setting here and passes every other setting to the
            // base.
            if (setting.a(ipw61s.e("MaxHeaderLength")))
            {
                // When setting.b() is false, the value from setting.c() is applied through cv and
                // ipw61bp.d is returned. Otherwise the current length is returned as text appended
                // to ipw61bp.d.
                if (!setting.b())
                {
                    cv(setting.c());
                    result = ipw61bp.d;
                }
                else
                    result = ipw61s.e(ipw61s.c(ipw61bp.d) + ey());
            }
            else
                result = base.c9(setting);
            return result;
        }

        /// <summary>
        /// These public methods only map to action numbers for RunAction: fk 1 connect, e2 2
        /// disconnect, e7 3 LIST, eh 4 NEWGROUPS, eu 5 XOVER, eo 6 ARTICLE, e5 7 HEAD, e9 8 BODY,
        /// e1 9 POST, eg 10 reset, e3 11 XPAT, fc 0.
        /// </summary>
        public void fk()
        {
            cx(1);
        }

        public void e2()
        {
            cx(2);
        }

        public void eo()
        {
            cx(6);
        }

        public void e9()
        {
            cx(8);
        }

        public void e5()
        {
            cx(7);
        }

        public void eu()
        {
            cx(5);
        }

        public void e3()
        {
            cx(11);
        }

        public void fc()
        {
            cx(0);
        }

        public void e7()
        {
            cx(3);
        }

        public void eh()
        {
            cx(4);
        }

        public ipw61s ak(ipw61s text)
        {
            ipw61s result = ipw61a7.a(text);
            return result;
        }

        public void e1()
        {
            cx(9);
        }

        public void eg()
        {
            cx(10);
        }

        /// <summary>
        /// Sends one command and returns once the final reply is 2xx or 3xx, so replies such as 340
        /// to POST count as success. With a null command nothing is logged, and the reply is read
        /// as is, which is how Connect takes the server greeting.
        /// </summary>
        internal void r(ipw61s command)
        {
            if (command != null)
            {
                // Masks the password in the logged line, so only "AUTHINFO PASS ********" reaches
                // the owner, while the real command is still sent.
                if (ipw61s.c(command).StartsWith("AUTHINFO PASS "))
                    h9(0, ipw61s.e("AUTHINFO PASS ********"));
                else
                    h9(0, command);
            }
            ht(command, ipw61bp.g);
            bool failed = false;
            for (; ; )
            {
                // Every reply line in base.f is logged as incoming (direction 1) before its code
                // is checked.
                h9(1, base.f);
                int length = base.f.s();
                // A line whose fourth character is '-' is treated as a continuation and is not
                // checked. Neither is a line of three characters or fewer, which is checked only
                // on its first character.
                if (length <= 3 || base.f.p(3) != '-')
                {
                    if (length > 0)
                    {
                        // Only the first digit decides: '1' keeps reading, '2' or '3' ends
                        // successfully, and any other digit, including '4', fails. For example
                        // "480 Authentication required" throws ipw61b5(181) with the message "NNTP
                        // protocol error. 480 Authentication required.".
                        switch (base.f.p(0))
                        {
                            case '1':
                                break;
                            case '2':
                            case '3':
                                return;
                            case '5':
                            default:
                                failed = true;
                                break;
                        }
                    }
                    else
                        failed = true;
                }

                if (failed)
                    throw new ipw61b5(181, ipw61s.l(ipw61s.l(ipw61s.e("NNTP protocol error. "), base.f), ipw61s.e(".")));
                // Called for 1xx and continuation lines before the loop checks base.f again; the
                // loop ends only through the return or the throw.
                bj();
            }
        }

        /// <summary>
        /// Reads a multi-line reply after r has accepted its status line. It resets the
        /// per-response state, then calls hc repeatedly while the connection holds, until cz sets
        /// receiveMode back to 0.
        /// </summary>
        private void ReceiveResponse(int mode)
        {
            receiveMode = mode;
            bodyLength = 0;
            atLineStart = true;
            lineBuffer.y();
            // The reset of shared state happens under base.s, so the data callbacks cannot see
            // half-reset counters.
            ipw61g.d(base.s);
            try
            {
                cj(true);
                while (receiveMode != 0)
                {
                    // If the connection drops before the terminating "." line, ipw61cr(32000) is
                    // thrown and the partial response is abandoned.
                    if (!f5())
                    throw new ipw61cr(32000);
                    hc();
                }
                // Reached only when the response ended normally; when an exception leaves the
                // loop, cj(false) is not called here.
                cj(false);
            }
            finally
            {
                ipw61g.c(base.s);
            }
        }

        private void ResetArticle()
        {
            // Clears every article field, including the raw command, so that values parsed from
            // one article are never mixed with the next. The search parameters are kept;
            // action 10 (ResetHeaders) clears them as well.
            from = replyTo = wc = wd = subject = newsgroups = references = organization = otherHeaders = base.h = rawCommand = headerName = ipw61s.e("");
            articleHeaders = null;
            articleText = null;
        }

        /// <summary>
        /// Does nothing when f5() already reports a connection. Otherwise it opens one, reads the
        /// greeting and sends AUTHINFO USER and then PASS, each only when the value is non-empty.
        /// </summary>
        private void Connect()
        {
            if (!f5())
            {
                h9(2, ipw61s.e("Connecting to news server."));
                gm();
                try
                {
                    r(null);
                    if (user.s() > 0)
                    r(ipw61s.l(ipw61s.e("AUTHINFO USER "), user));
                    if (password.s() > 0)
                    r(ipw61s.l(ipw61s.e("AUTHINFO PASS "), password));
                }
                catch (ipw61bn error)
                {
                    // On any protocol error the half-open connection is torn down, and errors from
                    // that teardown are dropped. The original error is rethrown, so the caller
                    // sees why the connect failed.
                    try
                    {
                        Disconnect();
                    }
                    catch (ipw61bn)
                    {
                    }
                    throw error;
                }
            }
        }

        /// <summary>
        /// Sends QUIT when connected; the finally block still calls ch(false) when QUIT fails, so
        /// the connection state is cleared either way.
        /// </summary>
        private void Disconnect()
        {
            if (f5())
            {
                try
                {
                    h9(2, ipw61s.e("Forcing disconnection from NNTP server."));
                    r(ipw61s.e("QUIT"));
                }
                finally
                {
                    ch(false);
                }
            }
        }

        /// <summary>
        /// Posts one article: From and Subject must be non-empty (184 and 185), and there must be
        /// either Newsgroups or a selected group (186). Newsgroups wins when both are set.
        /// </summary>
        private void PostArticle()
        {
            if (from.s() == 0)
            throw new ipw61b5(184);
            if (subject.s() == 0)
            throw new ipw61b5(185);
            if (newsgroups.s() == 0 && currentGroup.s() == 0)
            throw new ipw61b5(186);
            ipw61s groups = (newsgroups.s() > 0 ? newsgroups : currentGroup);
            // POST must get a 2xx or 3xx reply before any header is sent; otherwise r throws and
            // nothing else is written.
            r(ipw61s.e("POST"));
            j2cs.ipw61r headers = new j2cs.ipw61r();
            // From, Subject, Reply-To and Organization are encoded through q.ar, while Newsgroups,
            // References and Content-Type use q.@as. All of them are limited by maxHeaderLength
            // and ended with ipw61bp.g.
            headers.i(ipw61s.c(ipw61s.l(base.q.ar(ipw61s.l(ipw61s.e("From: "), from), maxHeaderLength), ipw61bp.g)));
            headers.i(ipw61s.c(ipw61s.l(base.q.ar(ipw61s.l(ipw61s.e("Subject: "), subject), maxHeaderLength), ipw61bp.g)));
            headers.i(ipw61s.c(ipw61s.l(base.q.@as(ipw61s.l(ipw61s.e("Newsgroups: "), groups), maxHeaderLength), ipw61bp.g)));
            // Content-Type is added only when q.ai() gives a non-empty charset and otherHeaders
            // does not already hold "content-type:" at its start or right after a line break.
            if (base.q.ai().s() > 0)
            {
                int position = otherHeaders.t().IndexOf("content-type:");
                // With ipw61bp.g as a two-character line end, "X-A: 1" + line end + "Content-Type:
                // x" finds position 8 and the last line end at 6; 6+2 equals 8, so no second
                // Content-Type is added.
                if (position == -1 || position > 0 && otherHeaders.m(ipw61s.c(ipw61bp.g), position) + 2 != position)
                headers.i(ipw61s.c(ipw61s.l(base.q.@as(ipw61s.l(ipw61s.e("Content-Type: text/plain; charset="), base.q.ai()), maxHeaderLength), ipw61bp.g)));
            }
            if (replyTo.s() > 0)
            {
                headers.i(ipw61s.c(ipw61s.l(base.q.ar(ipw61s.l(ipw61s.e("Reply-To: "), replyTo), maxHeaderLength), ipw61bp.g)));
            }
            if (references.s() > 0)
            {
                headers.i(ipw61s.c(ipw61s.l(base.q.@as(ipw61s.l(ipw61s.e("References: "), references), maxHeaderLength), ipw61bp.g)));
            }
            if (organization.s() > 0)
            {
                headers.i(ipw61s.c(ipw61s.l(base.q.ar(ipw61s.l(ipw61s.e("Organization: "), organization), maxHeaderLength), ipw61bp.g)));
            }
            if (otherHeaders.s() > 0)
            {
                // otherHeaders is copied as given and gets no line end here, so its value must
                // already end each of its lines.
                headers.i(ipw61s.c(otherHeaders));
            }
            // The empty line ends the header block, so everything written after it is body.
            headers.i(ipw61s.c(ipw61bp.g));
            bk(headers.g());
            if (articleText != null)
            {
                // op is set to 0 before each body transfer, and fl/fi bracket the transfer so the
                // owner sees start and end events.
                op = 0L;
                fl();
                by(ipw61b2.d(articleText).ab(), 2, 16384);
                fi();
            }
            // base.h is cleared by ResetArticle and is sent through jc after the in-memory text
            // when non-empty.
            if (base.h.s() > 0)
            {
                op = 0L;
                fl();
                jc(ipw61bw.d, 2);
                fi();
            }
            d3(ipw61bp.k);
            // A line holding only "." ends the article, and r checks the server's acceptance
            // reply.
            r(ipw61s.e("."));
        }

        private void SearchHeaders()
        {
            // Builds "header range pattern"; for example searchHeader "Subject", searchRange
            // "1-50" and searchPattern "*nntp*" send "XPAT Subject 1-50 *nntp*".
            ipw61s arguments = ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.l(searchHeader, ipw61s.e(" ")), searchRange), ipw61s.e(" ")), searchPattern);
            r(ipw61s.l(ipw61s.e("XPAT "), arguments));
        }

        /// <summary>
        /// Selects currentGroup and reads the counts from the reply: "211 3 10 12 misc.test" gives
        /// articleCount 3, firstArticle 10 and lastArticle 12.
        /// </summary>
        private void SelectGroup()
        {
            try
            {
                r(ipw61s.l(ipw61s.e("GROUP "), currentGroup));
                ipw61di tokens = new ipw61di(base.f, ipw61s.e(" "));
                // Skips the status-code token, so the next three tokens are count, first and last.
                tokens.a();
                articleCount = int.Parse(ipw61s.c(tokens.a()));
                firstArticle = int.Parse(ipw61s.c(tokens.a()));
                lastArticle = int.Parse(ipw61s.c(tokens.a()));
            }
            catch (FormatException)
            {
                // A failed selection clears currentGroup, so PostArticle no longer falls back to a
                // group that was never entered. A badly formatted reply is reported as
                // ipw61b5(181).
                currentGroup = ipw61s.e("");
                throw new ipw61b5(181);
            }
            catch (ipw61bn error)
            {
                currentGroup = ipw61s.e("");
                throw error;
            }
        }

        /// <summary>
        /// Clears the previous article. Buffers to collect headers and text are allocated only when
        /// base.e is non-zero; otherwise e0 and fe keep returning ipw61bp.d.
        /// </summary>
        private void PrepareArticle()
        {
            ResetArticle();
            if (base.e != 0L)
            {
                articleHeaders = new j2cs.ipw61r();
                articleText = new ipw61j();
            }
        }

        /// <summary>
        /// Parses one LIST or NEWGROUPS line in the order name, last number, first number, posting
        /// flag; for example "misc.test 3000 1 y" gives first 1 and last 3000.
        /// </summary>
        private void ParseGroupLine(ipw61s line)
        {
            ipw61di tokens = new ipw61di(line, ipw61s.e(" "));
            ipw61s group = tokens.a();
            ipw61s last = tokens.a();
            ipw61s first = tokens.a();
            // Posting is allowed when the fourth token matches "Y" through i.
            bool canPost = tokens.a().i("Y");
            int firstNumber = 0;
            int lastNumber = 0;
            // Numbers that are not numeric leave 0 for every value not yet parsed, and the line is
            // still reported.
            try
            {
                firstNumber = int.Parse(ipw61s.c(first));
                lastNumber = int.Parse(ipw61s.c(last));
            }
            catch (FormatException)
            {
            }
            lj(group, firstNumber, lastNumber, canPost);
        }

        /// <summary>
        /// Parses one tab-separated XOVER line in the order number, subject, from, date,
        /// message-id, references, bytes, lines. Whatever follows, read through tokens.b(), is
        /// passed on as the last argument.
        /// </summary>
        private void ParseOverviewLine(ipw61s line)
        {
            ipw61di tokens = new ipw61di(line, ipw61s.e("\t"));
            int number = 0;
            int byteCount = 0;
            int lineCount = 0;
            ipw61s numberText = tokens.a();
            // Only Subject and From are decoded through q.ab; the date, id and references are
            // passed on unchanged.
            ipw61s articleSubject = base.q.ab(tokens.a());
            ipw61s articleFrom = base.q.ab(tokens.a());
            ipw61s articleDate = tokens.a();
            ipw61s messageId = tokens.a();
            ipw61s articleReferences = tokens.a();
            ipw61s byteCountText = tokens.a();
            ipw61s lineCountText = tokens.a();
            // A non-numeric field stops parsing, so it and every later count stay 0; the line is
            // still reported.
            try
            {
                number = int.Parse(ipw61s.c(numberText));
                byteCount = int.Parse(ipw61s.c(byteCountText));
                lineCount = int.Parse(ipw61s.c(lineCountText));
            }
            catch (FormatException)
            {
            }
            lk(number, articleSubject, articleFrom, articleDate, messageId, articleReferences, byteCount, lineCount, tokens.b());
        }

        /// <summary>
        /// Reads an article number followed by the matching header value. Any failure, including a
        /// non-numeric number, is wrapped in ipw61bn, which cz reports through de without stopping
        /// the response.
        /// </summary>
        private void ParseSearchLine(ipw61s line)
        {
            try
            {
                ipw61a reader = new ipw61a(line);
                int number = int.Parse(ipw61s.c(reader.e()));
                h8(number, reader.e());
            }
            catch (Exception error)
            {
                throw new ipw61bn(error);
            }
        }

        /// <summary>
        /// Run by RunAction before every action except 0, so the base state and the q state are
        /// reset together.
        /// </summary>
        internal void e6()
        {
            base.e6();
            base.q.ae();
        }

        public bool es()
        {
            bool idle = currentAction == 0;
            return idle;
        }

        public void cx(int action)
        {
            RunAction(action);
        }

        /// <summary>
        /// Runs one action at a time. Action 0 goes straight to cy(); every other action is marked
        /// busy under base.s, run, and then finished in the outer finally, whatever happens.
        /// </summary>
        private void RunAction(int action)
        {
            if (action == 0)
            {
                cy();
            }
            else
            {
                ipw61g.d(base.s);
                try
                {
                    // A second action while one is running fails with ipw61b5(187) before any
                    // state changes.
                    if (currentAction != 0)
                    throw new ipw61b5(187);
                    e6();
                    // Every action except connect (1) and disconnect (2) opens the connection
                    // first. This includes the reset (10) and an empty raw command (12).
                    if (!f5() && action != 1 && action != 2)
                    Connect();
                    // Set under the same lock as the busy check, so two callers cannot both pass
                    // it.
                    currentAction = action;
                }
                finally
                {
                    ipw61g.c(base.s);
                }
                try
                {
                    try
                    {
                        int selected = action;
                        switch (selected)
                        {
                            case 1:
                                Connect();
                                break;
                            case 2:
                                Disconnect();
                                break;
                            case 3:
                                r(ipw61s.e("LIST"));
                                ReceiveResponse(3);
                                break;
                            case 4:
                                r(ipw61s.l(ipw61s.e("NEWGROUPS "), newGroupsSince));
                                ReceiveResponse(3);
                                break;
                            case 5:
                                // Before XOVER and BODY, q.aa(ipw61b2.ws) is called when q.ag()
                                // returns 1.
                                if (base.q.ag() == 1)
                                base.q.aa(ipw61b2.ws);
                                r(ipw61s.l(ipw61s.e("XOVER "), overviewRange));
                                ReceiveResponse(4);
                                break;
                            case 6:
                                PrepareArticle();
                                r(ipw61s.l(ipw61s.e("ARTICLE "), currentArticle));
                                ReceiveResponse(1);
                                break;
                            case 7:
                                PrepareArticle();
                                r(ipw61s.l(ipw61s.e("HEAD "), currentArticle));
                                ReceiveResponse(1);
                                break;
                            case 8:
                                PrepareArticle();
                                if (base.q.ag() == 1)
                                base.q.aa(ipw61b2.ws);
                                r(ipw61s.l(ipw61s.e("BODY "), currentArticle));
                                ReceiveResponse(2);
                                break;
                            // Clears the article fields and also the three search parameters that
                            // ResetArticle keeps.
                            case 10:
                                ResetArticle();
                                searchHeader = searchPattern = searchRange = ipw61s.e("");
                                break;
                            case 9:
                                PostArticle();
                                break;
                            case 11:
                                SearchHeaders();
                                ReceiveResponse(5);
                                break;
                            // Action 13 is started only by the ah setter, when a non-empty group
                            // is assigned.
                            case 13:
                                SelectGroup();
                                break;
                            case 12:
                                if (rawCommand.s() > 0)
                                r(rawCommand);
                                break;
                        }
                    }
                    catch (ipw61bn error)
                    {
                        // Errors are handed to n instead of being thrown here; the finally block
                        // below rethrows whatever error is pending in ((ipw61b6)this).a.
                        n(error);
                    }
                }
                finally
                {
                    ipw61g.d(base.s);
                    try
                    {
                        try
                        {
                            if (((ipw61b6)this).a != null)
                            {
                                // For an error with code 201, iz(false, true) is tried first and
                                // its own failure is ignored, so the pending error is still the
                                // one thrown.
                                if (((ipw61b6)this).a.b() == 201)
                                {
                                    try
                                    {
                                        iz(false, true);
                                    }
                                    catch (ipw61bn)
                                    {
                                    }
                                }
                                throw ((ipw61b6)this).a;
                            }
                        }
                        finally
                        {
                            // Always runs, even when an error is rethrown, so a failed action
                            // never leaves the object busy.
                            currentAction = 0;
                            f8();
                        }
                    }
                    finally
                    {
                        ipw61g.c(base.s);
                    }
                }
            }
        }

        public ipw61s ej()
        {
            ipw61s result = f6();
            return result;
        }

        public void ac(ipw61s value)
        {
            try
            {
                bq(value);
            }
            catch (ipw61bn error)
            {
                throw error;
            }
        }

        public int er()
        {
            int result = f7();
            return result;
        }

        public void cy(int port)
        {
            try
            {
                dv(port);
            }
            catch (ipw61bn error)
            {
                throw error;
            }
        }

        public ipw61s fg()
        {
            ipw61s result = user;
            return result;
        }

        public void ae(ipw61s value)
        {
            user = value != null ? value : ipw61bp.d;
        }

        public ipw61s ei()
        {
            ipw61s result = password;
            return result;
        }

        public void ag(ipw61s value)
        {
            password = value != null ? value : ipw61bp.d;
        }

        public ipw61s ex()
        {
            ipw61s result = from;
            return result;
        }

        public void w(ipw61s value)
        {
            from = ipw61b2.x(value);
        }

        public ipw61s fa()
        {
            ipw61s result = replyTo;
            return result;
        }

        public void x(ipw61s value)
        {
            replyTo = value != null ? value : ipw61bp.d;
        }

        public ipw61s ff()
        {
            ipw61s result = subject;
            return result;
        }

        public void af(ipw61s value)
        {
            subject = ipw61b2.x(value);
        }

        public ipw61s en()
        {
            ipw61s result = newsgroups;
            return result;
        }

        public void ai(ipw61s value)
        {
            newsgroups = value != null ? value : ipw61bp.d;
        }

        public ipw61s eq()
        {
            ipw61s result = references;
            return result;
        }

        public void ab(ipw61s value)
        {
            references = ipw61b2.x(value);
        }

        public ipw61s ez()
        {
            ipw61s result = organization;
            return result;
        }

        public void v(ipw61s value)
        {
            organization = value != null ? value : ipw61bp.d;
        }

        public ipw61s el()
        {
            ipw61s result = otherHeaders;
            return result;
        }

        public void z(ipw61s value)
        {
            otherHeaders = ipw61b2.v(value);
        }

        public ipw61s e0()
        {
            ipw61s result = articleHeaders == null ? ipw61bp.d : articleHeaders.g();
            return result;
        }

        /// <summary>
        /// Returns the article text, from w() or, when that throws ipw61bn, from z(). It returns
        /// ipw61bp.d when no text buffer exists.
        /// </summary>
        public ipw61s fe()
        {
            ipw61g.d(base.s);
            try
            {
                if (articleText == null)
                return ipw61bp.d;
                try
                {
                    return articleText.w();
                }
                catch (ipw61bn)
                {
                    return articleText.z();
                }
            }
            finally
            {
                ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// A null value removes the outgoing body. Otherwise the value is stored through q.z and
        /// tagged with the charset from q.ai(), the same charset PostArticle advertises in
        /// Content-Type.
        /// </summary>
        public void al(ipw61s value)
        {
            if (value == null)
            {
                articleText = null;
            }
            else
            {
                ipw61j buffer = new ipw61j();
                articleText = buffer.v(base.q.z(value));
                articleText.b(base.q.ai());
            }
        }

        public ipw61s fb()
        {
            ipw61s result = newGroupsSince;
            return result;
        }

        public void y(ipw61s value)
        {
            newGroupsSince = value != null ? value : ipw61bp.d;
        }

        public ipw61s ef()
        {
            ipw61s result = currentGroup;
            return result;
        }

        /// <summary>
        /// Assigning a non-empty group selects it on the server at once through RunAction(13), so
        /// this setter can block and throw. Assigning empty only clears the value.
        /// </summary>
        public void ah(ipw61s value)
        {
            currentGroup = value != null ? value : ipw61bp.d;
            if (currentGroup.s() > 0)
            RunAction(13);
        }

        public int fh()
        {
            int result = firstArticle;
            return result;
        }

        public int ev()
        {
            int result = lastArticle;
            return result;
        }

        public int fj()
        {
            int result = articleCount;
            return result;
        }

        public ipw61s et()
        {
            ipw61s result = currentArticle;
            return result;
        }

        /// <summary>
        /// Setting a new article id fetches it at once with ARTICLE (action 6). Setting the same id
        /// again, as g compares it, returns without fetching. Null is treated as ipw61bp.d.
        /// </summary>
        public void aa(ipw61s value)
        {
            if (value == null)
            value = ipw61bp.d;
            if (value.g(ipw61s.c(currentArticle)))
            return;
            currentArticle = value;
            RunAction(6);
        }

        public ipw61s e8()
        {
            ipw61s result = overviewRange;
            return result;
        }

        public void aj(ipw61s value)
        {
            overviewRange = value != null ? value : ipw61bp.d;
        }

        public int ey()
        {
            int result = maxHeaderLength;
            return result;
        }

        /// <summary>
        /// Negative values are stored as 0; for example -5 becomes 0.
        /// </summary>
        public void cv(int value)
        {
            maxHeaderLength = value > 0 ? value : 0;
        }

        /// <summary>
        /// Assigning a raw command sends it at once through action 12. Only the status reply is
        /// checked, and an empty command still connects without sending anything.
        /// </summary>
        public void u(ipw61s value)
        {
            rawCommand = value != null ? value : ipw61bp.d;
            RunAction(12);
        }

        public int ep()
        {
            int result = limit;
            return result;
        }

        public void cw(int value)
        {
            limit = value;
        }

        public ipw61s fd()
        {
            ipw61s result = searchHeader;
            return result;
        }

        public void s(ipw61s value)
        {
            searchHeader = value == null ? ipw61bp.d : value;
        }

        public ipw61s e4()
        {
            ipw61s result = searchPattern;
            return result;
        }

        public void t(ipw61s value)
        {
            searchPattern = value != null ? value : ipw61bp.d;
        }

        public ipw61s em()
        {
            ipw61s result = searchRange;
            return result;
        }

        public void ad(ipw61s value)
        {
            searchRange = value != null ? value : ipw61bp.d;
        }

        public ipw61s ek()
        {
            ipw61s result = wc;
            return result;
        }

        public ipw61s ew()
        {
            ipw61s result = wd;
            return result;
        }

        /// <summary>
        /// Forwards name, code and value to the owner; detail is not passed on.
        /// </summary>
        public override void db(ipw61s name, int code, ipw61s value, ipw61s detail)
        {
            if (owner != null)
            owner.x(name, code, value);
        }

        /// <summary>
        /// Code 0 logs "Connected." as a status line (direction 2); any other code is reported to
        /// the owner as ipw61b5(182).
        /// </summary>
        public override void dc(int code, ipw61s description)
        {
            if (code == 0)
            {
                h9(2, ipw61s.e("Connected."));
            }
            else
            {
                de(new ipw61b5(182));
            }
        }

        /// <summary>
        /// Reports only while ((ipw61b6)this).f is non-null: code 0 logs "Disconnected.", and any
        /// other code is reported as ipw61b5(182).
        /// </summary>
        public override void dd(int code, ipw61s description)
        {
            if (((ipw61b6)this).f != null)
            {
                if (code == 0)
                {
                    h9(2, ipw61s.e("Disconnected."));
                }
                else
                {
                    de(new ipw61b5(182));
                }
            }
        }

        /// <summary>
        /// Handles incoming data in chunks, with complete set when a chunk ends a line. receiveMode
        /// decides the handling, and ending a multi-line reply means setting receiveMode to 0 and
        /// calling ipw61g.b(base.s).
        /// </summary>
        public override void cz(byte[] data, bool complete)
        {
            ipw61s headerLine;
            ipw61s name;
            ipw61s value;
            int length;
            byte[] original;
            int mode = receiveMode;
            switch (mode)
            {
                case 0:
                    base.cz(data, complete);
                    break;
                case 1:
                    // Header lines are handled only when complete, so a partial header chunk is
                    // dropped.
                    if (complete)
                    {
                        // The empty line after the headers of an ARTICLE reply switches to body
                        // mode 2 with atLineStart set. Before that, jb(0L) is called when base.g
                        // is non-empty, and its error is reported without stopping.
                        if (data.Length == 0)
                        {
                            if (base.g.s() > 0)
                            {
                                try
                                {
                                    jb(0L);
                                }
                                catch (ipw61bn error)
                                {
                                    n(error);
                                    de(error);
                                }
                            }
                            atLineStart = true;
                            receiveMode = 2;
                            fl();
                        }
                        else if (data.Length == 1 && data[0] == 46)
                        {
                            // A lone "." ends a reply that has no body part, such as the reply to
                            // HEAD.
                            receiveMode = 0;
                            ipw61g.b(base.s);
                        }
                        else
                        {
                            // A continuation line yields an empty name, so headerName keeps the
                            // previous name and the value is appended to the same field below.
                            headerLine = ipw61b2.g(data);
                            name = ipw61br.b(headerLine);
                            value = ipw61br.a(headerLine);
                            // The event gets the value before any decoding, while the stored
                            // fields below get Subject, From and Reply-To decoded.
                            this.hn(name, value);
                            if (name.s() > 0)
                            headerName = name;
                            if (articleHeaders != null)
                            {
                                if (name.s() > 0)
                                articleHeaders.i(ipw61s.c(name)).i(":");
                                articleHeaders.i(" ").i(ipw61s.c(value)).i(ipw61s.c(ipw61bp.g));
                            }
                            // A Content-Type header updates q, and the text buffer's charset is
                            // switched to what q.af() now reports, so later body lines are read
                            // with it.
                            if (headerName.i("Content-Type"))
                            {
                                base.q.y(value);
                                if (articleText != null)
                                articleText.b(base.q.af());
                            }
                            else if (headerName.i("Subject") || headerName.i("From") || headerName.i("Reply-To"))
                            {
                                value = base.q.ab(value);
                            }
                            // Values are appended, not replaced. Together with ResetArticle
                            // clearing the fields first, this joins folded header lines into one
                            // value.
                            if (headerName.i("from"))
                            {
                                from = ipw61s.l(from, value);
                            }
                            else if (headerName.i("reply-to"))
                            {
                                replyTo = ipw61s.l(replyTo, value);
                            }
                            else if (headerName.i("newsgroups"))
                            {
                                newsgroups = ipw61s.l(newsgroups, value);
                            }
                            else if (headerName.i("references"))
                            {
                                references = ipw61s.l(references, value);
                            }
                            else if (headerName.i("organization"))
                            {
                                organization = ipw61s.l(organization, value);
                            }
                            else if (headerName.i("subject"))
                            {
                                subject = ipw61s.l(subject, value);
                            }
                            else if (headerName.i("message-id"))
                            {
                                wd = ipw61s.l(wd, value);
                            }
                            else if (headerName.i("date"))
                            {
                                wc = ipw61s.l(wc, value);
                            }
                        }
                    }

                    break;
                // Body lines follow NNTP dot-stuffing: a line of only "." ends the body, and a
                // leading "." is removed from any other line, so "..x" is delivered as ".x".
                case 2:
                    length = data.Length;
                    if (atLineStart && length > 0 && data[0] == 46)
                    {
                        length--;
                        if (length == 0)
                        {
                            // At the end of the body, gl() and fi() are called before receiveMode
                            // is set to 0.
                            gl();
                            fi();
                            receiveMode = 0;
                            ipw61g.b(base.s);
                            break;
                        }
                        original = data;
                        data = new byte[length];
                        ipw61v.b(original, 1, data, 0, length);
                    }
                    // A chunk without a line end means the next chunk continues the same line, so
                    // its leading "." must not be stripped.
                    atLineStart = complete;
                    // Counts delivered bytes plus 2 per completed line; "hello" followed by "..x"
                    // gives 5+2 and then 2+2, so bodyLength is 11.
                    bodyLength += length;
                    if (complete)
                    {
                        bodyLength += 2;
                    }
                    try
                    {
                        // Each chunk is written with ipw61bp.k after a complete line and ipw61bp.b
                        // otherwise; the same choice is used when appending to articleText.
                        jf(data, complete ? ipw61bp.k : ipw61bp.b);
                    }
                    catch (ipw61bn error)
                    {
                        n(error);
                        de(error);
                    }
                    if (articleText != null)
                        articleText.t(data).v(complete ? ipw61bp.k : ipw61bp.b);
                    // Reports the running total with each chunk, so the owner gets cumulative
                    // progress, not per-chunk sizes.
                    j6(bodyLength, data, complete);
                    break;
                default:
                    lineBuffer.t(data);
                    // Checked on every chunk: a buffer that is empty or holds only "." ends the
                    // listing before any parsing happens.
                    if (lineBuffer.x() == 0 || (lineBuffer.x() == 1 && lineBuffer.aa()[0] == 46))
                    {
                        receiveMode = 0;
                        ipw61g.b(base.s);
                    }
                    else if (complete)
                    {
                        try
                        {
                            mode = receiveMode;
                            switch (mode)
                            {
                                case 3:
                                    ParseGroupLine(lineBuffer.z());
                                    break;
                                case 4:
                                    ParseOverviewLine(lineBuffer.z());
                                    break;
                                case 5:
                                    this.ParseSearchLine(lineBuffer.z());
                                    break;
                            }
                        }
                        catch (ipw61bn error)
                        {
                            // A line that fails to parse is reported to the owner, and the rest of
                            // the listing is still processed.
                            de(error);
                        }
                        // Cleared only after a complete line, so partial chunks build up until the
                        // line end arrives.
                        lineBuffer.y();
                    }

                    break;
            }
        }

        /// <summary>
        /// Sends a log line to the owner: 0 for commands sent, 1 for replies and 2 for status. It
        /// runs under base.s and is suppressed while an error is pending.
        /// </summary>
        public virtual void h9(int direction, ipw61s message)
        {
            ipw61g.d(base.s);
            try
            {
                if (((ipw61b6)this).a == null && owner != null)
                owner.z(direction, message);
            }
            finally
            {
                ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// fl and fi bracket a body transfer with start and end events; each runs under base.s and
        /// is skipped once an error is pending.
        /// </summary>
        public virtual void fl()
        {
            ipw61g.d(base.s);
            try
            {
                if (((ipw61b6)this).a == null && owner != null)
                owner.y();
            }
            finally
            {
                ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Passes the cumulative byte count, widened to long, with the chunk and its end-of-line
        /// flag; it is skipped while an error is pending.
        /// </summary>
        public virtual void j6(int bytesTransferred, byte[] text, bool endOfLine)
        {
            if (((ipw61b6)this).a == null && owner != null)
            owner.x((long)bytesTransferred, text, endOfLine);
        }

        public virtual void fi()
        {
            ipw61g.d(base.s);
            try
            {
                if (((ipw61b6)this).a == null && owner != null)
                owner.x();
            }
            finally
            {
                ipw61g.c(base.s);
            }
        }

        /// <summary>
        /// Passes a base-class transfer with its end-of-line flag always false.
        /// </summary>
        public override void cx(long bytesTransferred, byte[] text)
        {
            if (((ipw61b6)this).a == null && owner != null)
            owner.x(bytesTransferred, text, false);
        }

        /// <summary>
        /// Forwards the error code and its description from da(); unlike the other forwarders it
        /// also runs while an error is pending.
        /// </summary>
        public override void de(ipw61bn error)
        {
            if (owner != null)
            owner.x(error.b(), error.da());
        }

        /// <summary>
        /// The remaining forwarders each pass one parsed header, group, overview line or search hit
        /// to the owner, and do nothing while an error is pending or without an owner.
        /// </summary>
        public virtual void hn(ipw61s field, ipw61s value)
        {
            if (((ipw61b6)this).a == null && owner != null)
            owner.x(field, value);
        }

        public virtual void lj(ipw61s group, int firstNumber, int lastNumber, bool canPost)
        {
            if (((ipw61b6)this).a == null && owner != null)
            owner.x(group, firstNumber, lastNumber, canPost);
        }

        public virtual void lk(int number, ipw61s articleSubject, ipw61s articleFrom, ipw61s articleDate, ipw61s messageId, ipw61s articleReferences, int byteCount, int lineCount, ipw61s otherFields)
        {
            if (((ipw61b6)this).a == null && owner != null)
            owner.x(number, articleSubject, articleFrom, articleDate, messageId, articleReferences, byteCount, lineCount, otherFields);
        }

        public virtual void h8(int number, ipw61s header)
        {
            if (((ipw61b6)this).a == null && owner != null)
            owner.y(number, header);
        }
    }
}
