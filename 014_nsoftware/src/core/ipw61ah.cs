/*
 * Runs a two-step domain lookup over the connection inherited from ipw61bw. If no registrar server
 * is set yet, q sends "domain <name>" to defaultServer and scans the reply lines for "whois
 * server:" to learn one. It then sends the bare name to that registrar and collects each reply
 * line into response until an ipw61bn with code 32000 ends the read. The state field makes
 * overlapping queries and setter calls fail with error 531, and callbacks go to the ipw61d5 owner
 * when one was given.
 */
namespace nsoftware.core {
    using System;
    using nsoftware.core.j2cs;

    internal class ipw61ah : ipw61bw {
        /// <summary>
        /// Owner that receives callbacks, or null when the constructor's first argument is not an
        /// ipw61d5. It is a different field from base.f, the inherited field that q reads reply
        /// lines from.
        /// </summary>
        internal ipw61d5 f;
        /// <summary>
        /// 0 when idle and 1 while q runs; q's outer finally block always puts it back to 0.
        /// </summary>
        private int state = 0;
        /// <summary>
        /// Empty means unknown, so q looks it up first; once found it stays set for later queries.
        /// </summary>
        private ipw61s registrar = nsoftware.core.j2cs.ipw61s.e("");
        private ipw61s lastDomain = nsoftware.core.j2cs.ipw61s.e("");
        private ipw61s defaultServer = nsoftware.core.j2cs.ipw61s.e("whois.internic.net");
        private j2cs.ipw61r response = new nsoftware.core.j2cs.ipw61r();
        /// <summary>
        /// An ipw61bn thrown by the dv and d7 setup calls is swallowed, so construction does not
        /// fail on it.
        /// </summary>
        public ipw61ah(Object A_0, Object A_1) : base(A_0, A_1) {
            if (A_0 is ipw61d5) {
                f = (ipw61d5)A_0;
            }
            try {
                dv(43);
                d7(ipw61bp.j);
            } catch (ipw61bn) {
            }
        }

        public void d8() {
            cy();
        }

        public void r(ipw61s A_0) {
            q(A_0);
        }

        public ipw61s eb() {
            ipw61s result = lastDomain;
            return result;
        }

        /// <summary>
        /// A null name does nothing, and an empty name calls cy instead of sending a query.
        /// </summary>
        public void q(ipw61s A_0) {
            if (A_0 == null) {
                return;
            } else if (A_0.s() == 0) {
                cy();
            } else {
                nsoftware.core.j2cs.ipw61g.d(s);
                try {
                    // The check and the set of state happen between the same ipw61g.d(s) and
                    // ipw61g.c(s) calls, so a second caller sees state 1 and gets error 531.
                    if (state != 0) {
                        throw new ipw61bn(531, nsoftware.core.j2cs.ipw61s.e("Busy performing current action."));
                    }
                    e6();
                    state = 1;
                    lastDomain = A_0;
                } finally {
                    nsoftware.core.j2cs.ipw61g.c(s);
                }
                try {
                    // The lookup step is skipped when p has supplied a registrar or an earlier
                    // query found one.
                    if (registrar.s() == 0) {
                        bq(defaultServer);
                        nsoftware.core.j2cs.ipw61g.d(s);
                        try {
                            iz(true, true);
                        } finally {
                            nsoftware.core.j2cs.ipw61g.c(s);
                        }
                        d5(ipw61b2.t(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.
                                l(nsoftware.core.j2cs.ipw61s.e("domain "), A_0), ipw61bp.g)));
                        // Keeps reading lines until one contains the lowercase text "whois
                        // server:"; the search is case-sensitive, so "Whois Server:" does not
                        // match.
                        while (registrar.s() == 0) {
                            bj();
                            int start = base.f.t().IndexOf("whois server:");
                            int end = 0;
                            if (start != -1) {
                                try {
                                    start += "whois server:".Length;
                                    // Skips spaces and tabs after the colon; an exception from p
                                    // stops the scan where it stands.
                                    for (; base.f.p(start) == ' ' || base.f.p(start) == '\t'; start++) {
                                    }
                                } catch (Exception) {
                                }
                                try {
                                    end = start;
                                    // The host ends at the next space or tab. For "whois server:
                                    // whois.example.net", start lands on the first w and end runs
                                    // to the end of the line, or to wherever p throws.
                                    for (; base.f.p(end) != ' ' && base.f.p(end) != '\t'; end++) {
                                    }
                                } catch (Exception) {
                                }
                                registrar = nsoftware.core.j2cs.ipw61s.e(base.f.d(start, end));
                            }
                        }
                        nsoftware.core.j2cs.ipw61g.d(s);
                        try {
                            iz(false, false);
                        } finally {
                            nsoftware.core.j2cs.ipw61g.c(s);
                        }
                    }
                    response.d(0);
                    bq(registrar);
                    gm();
                    d5(ipw61b2.t(nsoftware.core.j2cs.ipw61s.l(A_0, ipw61bp.g)));
                    try {
                        // The loop only ends by an exception: code 32000 counts as the normal end
                        // of the reply, and any other code goes up to the caller.
                        for (;;) {
                            bj();
                            // Each line is stored followed by ipw61bp.g, the same terminator that
                            // is sent after each query.
                            response.i(nsoftware.core.j2cs.ipw61s.c(base.f)).i(nsoftware.core.j2cs.ipw61s.c(ipw61bp.g));
                        }
                    } catch (ipw61bn ex) {
                        if (ex.b() != 32000) {
                            throw ex;
                        }
                    }
                } finally {
                    // Runs on success and on failure, so state goes back to 0 and later calls are
                    // not rejected as busy.
                    nsoftware.core.j2cs.ipw61g.d(s);
                    try {
                        try {
                            // An ipw61bn from this call is dropped so that the reset below still
                            // runs.
                            iz(false, true);
                        } catch (ipw61bn) {
                        }
                        state = 0;
                        f8();
                    } finally {
                        nsoftware.core.j2cs.ipw61g.c(s);
                    }
                    // This error 125 is thrown from the finally block, so if the lookup already
                    // threw, it replaces that exception.
                    if (registrar.s() == 0) {
                        ipw61s message = nsoftware.core.j2cs.ipw61s.e("Can't find registrar server for domain. Please supply in the Server property.");
                        throw new ipw61bn(125, message);
                    }
                }
            }
        }

        public ipw61s d9() {
            ipw61s result = response.g();
            return result;
        }
        public ipw61s ec() {
            ipw61s result = registrar;
            return result;
        }
        /// <summary>
        /// Fails with 531 while a query runs, and null stores ipw61bp.d instead. A non-empty value
        /// makes q go straight to this server.
        /// </summary>
        public void p(ipw61s A_0) {
            nsoftware.core.j2cs.ipw61g.d(s);
            try {
                if (state != 0) {
                    throw new ipw61bn(531, nsoftware.core.j2cs.ipw61s.e("Busy performing current action."));
                }
                registrar = A_0 != null ? A_0 : ipw61bp.d;
            } finally {
                nsoftware.core.j2cs.ipw61g.c(s);
            }
        }

        public ipw61s ea() {
            ipw61s result = defaultServer;
            return result;
        }
        /// <summary>
        /// Follows the same rules as p, but for the server used in the lookup step.
        /// </summary>
        public void o(ipw61s A_0) {
            nsoftware.core.j2cs.ipw61g.d(s);
            try {
                if (state != 0) {
                    throw new ipw61bn(531, nsoftware.core.j2cs.ipw61s.e("Busy performing current action."));
                }
                defaultServer = A_0 != null ? A_0 : ipw61bp.d;
            } finally {
                nsoftware.core.j2cs.ipw61g.c(s);
            }
        }

        public override void dc(int A_0, ipw61s A_1) {
            if (f != null) {
                f.e(A_0, A_1);
            }
        }

        /// <summary>
        /// A_3 is not passed on.
        /// </summary>
        public override void db(ipw61s A_0, int A_1, ipw61s A_2, ipw61s A_3) {
            if (f != null) {
                f.e(A_0, A_1, A_2);
            }
        }

        public override void dd(int A_0, ipw61s A_1) {
            // Also needs the inherited ipw61b6 field f, reached through the cast because this
            // class's own f hides it.
            if (f != null && ((ipw61b6)this).f != null) {
                f.f(A_0, A_1);
            }
        }

        /// <summary>
        /// Passes on the exception's code b() and its message da().
        /// </summary>
        public override void de(ipw61bn A_0) {
            if (f != null) {
                f.g(A_0.b(), A_0.da());
            }
        }
    }
}
