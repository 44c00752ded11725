/*
 * Drives one data channel of an ipw61d3 session. It names itself from the session's name list,
 * then dispatches each received chunk on `mode`: it drops the chunk, counts it and writes it to a
 * file or forwards it, or hands the session each line either raw or parsed as a directory-listing
 * entry. `eb` and `ct` set the mode before calling `RunTransfer`, which runs `hj`, notifies the
 * session through `ek` and `es`, and always ends with `f8`. The first storage error is kept in `e`
 * and reported to the session through `de`.
 */
using System;

using nsoftware.core.j2cs;
using nsoftware.core;

namespace nsoftware.core
{
    internal class ipw61c1 : ipw61bw
    {
        /// <summary>
        /// Set in `eb` when `g.s()` is non-zero; it picks `jf` over forwarding bytes to the
        /// session.
        /// </summary>
        private bool writeToFile;
        /// <summary>
        /// Running byte count: each chunk adds its length, and each end of line adds
        /// `ipw61bp.k.Length`, so the count includes line terminators; `eb` passes it to `jb`.
        /// </summary>
        internal long c;
        internal bool d;
        private ipw61d3 owner;
        /// <summary>
        /// Mode 0 drops data, 1 counts and stores it, 2 passes raw lines, 3 parses listing lines;
        /// other values drop data.
        /// </summary>
        private int mode = 0;
        /// <summary>
        /// Once set, mode 1 chunks are still counted but no longer written or forwarded, so the
        /// error is reported only once.
        /// </summary>
        internal ipw61bn e = null;

        internal ipw61c1(ipw61d3 session, object context) : base(null, context)
        {
            owner = session;
            a2(((ipw61b6)session).c);
            ea();
        }

        internal ipw61c1(ipw61d3 session, System.Net.Sockets.Socket socket, object context) : base(null, socket, context)
        {
            owner = session;
            try
            {
                // A failure to apply this option is ignored, so construction still finishes.
                bt(j2cs.ipw61s.e("MustUseThreadPool=true"));
            }
            catch (Exception)
            {
            }
            a2(((ipw61b6)session).c);
            ea();
        }

        internal override void az()
        {
            // The base closes first, then the session is told.
            base.az();
            owner.az();
        }

        internal void ea()
        {
            if (((ipw61a9)owner).r.oa == null)
            {
                return;
            }
            System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
            string[] names = ((ipw61a9)owner).r.oa.g;
            String temp = ((ipw61a9)owner).r.oa.g[0];
            // Inserts ".DATA" plus a counter before the last dot of the first name, so each data
            // channel gets a distinct name. The counter on the session is bumped as part of the
            // same expression, so the first data channel gets ".DATA1". A first name with no dot
            // gets the suffix at its end.
            int dot = temp.LastIndexOf('.');
            stringBuilder.Append(temp.Insert(dot < 0 ? temp.Length : dot, ".DATA" + (((ipw61a9)owner).r.oa.oy = ((ipw61a9)owner).r.oa.oy + 1)));
            for (int i2 = 1; i2 < names.Length; i2++)
            {
                stringBuilder.Append(";").Append(names[i2]);
            }
            r.b2(stringBuilder.ToString());
        }

        private void CompleteTransfer()
        {
            gk();
            owner.es();
        }

        private void RunTransfer()
        {
            try
            {
                // `hj` runs between `ipw61g.d` and `ipw61g.c` on `s`. `c` is in a finally block,
                // so it still runs when `hj` throws.
                j2cs.ipw61g.d(s);
                try
                {
                    hj(System.Threading.Thread.CurrentThread);
                }
                finally
                {
                    j2cs.ipw61g.c(s);
                }
                // Reached only when `hj` returns normally, so the session hears of completion only
                // after a full run.
                cj(true);
                owner.ek();
                CompleteTransfer();
            }
            finally
            {
                // The outer finally makes `f8` run after failed transfers too.
                j2cs.ipw61g.d(s);
                try
                {
                    f8();
                }
                finally
                {
                    j2cs.ipw61g.c(s);
                }
            }
        }

        internal void eb()
        {
            try
            {
                writeToFile = !(g.s() == 0);
                if (writeToFile)
                {
                    try
                    {
                        // If this throws, the error is kept and reported, but the transfer still
                        // runs.
                        jb(c);
                    }
                    catch (ipw61bn e2)
                    {
                        e = e2;
                        owner.de(e);
                    }
                }
                mode = 1;
                // The argument to `d7` depends on whether `owner.i` is 1.
                d7(owner.i == 1 ? ipw61bp.k : ipw61bp.b);
                RunTransfer();
            }
            finally
            {
                // `gl` runs even when `RunTransfer` throws.
                gl();
            }
        }

        /// <summary>
        /// Starts a run in any mode, always with `ipw61bp.k` for `d7`.
        /// </summary>
        internal void ct(int newMode)
        {
            mode = newMode;
            d7(ipw61bp.k);
            RunTransfer();
        }

        public override void a0(ipw61bn error)
        {
            // The flag is set before `base.a0`, so it is already true while the base handles the
            // error.
            d = true;
            base.a0(error);
        }

        public override void cz(byte[] data, bool endOfLine)
        {
            switch (mode)
            {
                case 0:
                    return;
                case 1:
                    // Counted before the `e` check, so the count keeps growing after an error.
                    c += data.Length;
                    try
                    {
                        if (e != null)
                        {
                            return;
                        }
                        if (writeToFile)
                        {
                            jf(data, endOfLine ? ipw61bp.n : ipw61bp.b);
                            if (endOfLine)
                            {
                                c += ipw61bp.k.Length;
                            }
                            // In file mode the session receives only the updated count with
                            // `ipw61bp.b`, not the bytes.
                            owner.cx(c, ipw61bp.b);
                        }
                        else
                        {
                            owner.cx(c, data);
                            if (endOfLine)
                            {
                                c += ipw61bp.k.Length;
                                owner.cx(c, ipw61bp.k);
                            }
                        }
                    }
                    catch (ipw61bn e2)
                    {
                        e = e2;
                        owner.de(e);
                    }
                    return;
                case 2:
                    j2cs.ipw61s line = q.l(data);
                    owner.lb(line, line, false, 0, ipw61bp.d);
                    return;
                case 3:
                    o(q.l(data));
                    return;
                default:
                    return;
            }
        }

        internal void o(j2cs.ipw61s line)
        {
            // Lines starting with "total" produce no entry.
            if (line.k("total"))
            {
                return;
            }
            j2cs.ipw61s name = j2cs.ipw61s.e("");
            j2cs.ipw61s date = j2cs.ipw61s.e("");
            long size = 0;
            bool isDir = false;

            try
            {
                char ch;

                j2cs.ipw61a anyParser = new j2cs.ipw61a(line);
                ch = line.p(0);
                // A digit-first line such as "01-02-20 10:00AM <DIR> docs" joins its first two
                // fields as the date. The third field marks a directory, or else holds the size,
                // with non-digits removed: "1,234" gives 1234.
                if (ch >= '0' && ch <= '9')
                {
                    date = j2cs.ipw61s.l(j2cs.ipw61s.l(anyParser.e(), j2cs.ipw61s.e(" ")), anyParser.e());
                    j2cs.ipw61s field = anyParser.e();
                    isDir = field.i("<DIR>");
                    if (!isDir)
                    {
                        j2cs.ipw61r stringBuilder = new j2cs.ipw61r();
                        int length = field.s();
                        for (int index = 0; index < length; index++)
                        {
                            ch = field.p(index);
                            if (ch >= '0' && ch <= '9')
                            {
                                stringBuilder.a(ch);
                            }
                        }
                        size = long.Parse(j2cs.ipw61s.c(stringBuilder.g()));
                    }
                }
                else
                {
                    // For "drwxr-xr-x 2 u g 4096 Jan 01 12:00 docs" three fields are skipped, and
                    // "g" fails to parse. The catch then takes 4096 as size and "Jan" as date.
                    isDir = ch == 'd';
                    anyParser.e();
                    anyParser.e();
                    anyParser.e();
                    j2cs.ipw61s field = anyParser.e();
                    try
                    {
                        size = long.Parse(j2cs.ipw61s.c(field));
                        date = anyParser.e();
                        try
                        {
                            // If the field after the size is also numeric, it replaces the size
                            // and the date moves one field on.
                            size = long.Parse(j2cs.ipw61s.c(date));
                            date = anyParser.e();
                        }
                        catch (Exception)
                        {
                        }
                    }
                    catch (Exception)
                    {
                        try
                        {
                            size = long.Parse(j2cs.ipw61s.c(anyParser.e()));
                        }
                        catch (Exception)
                        {
                        }
                        date = anyParser.e();
                    }
                    // These two appends turn "Jan" into "Jan 01 12:00".
                    date = j2cs.ipw61s.l(date, j2cs.ipw61s.l(j2cs.ipw61s.e(" "), anyParser.e()));
                    date = j2cs.ipw61s.l(date, j2cs.ipw61s.l(j2cs.ipw61s.e(" "), anyParser.e()));
                }
                // The name is the next field, joined with `anyParser.a("")` when `anyParser.g()`
                // is true and with `ipw61bp.d` otherwise.
                name = j2cs.ipw61s.l(anyParser.e(), anyParser.g() ? anyParser.a(j2cs.ipw61s.e("")) : ipw61bp.d);
            }
            catch (Exception)
            {
            }
            // Any parse exception leaves the values collected so far, and the entry is still
            // reported with the raw line.
            owner.lb(line, name, isDir, size, date);
        }

        public override void cx(long position, byte[] data)
        {
            // Only the position reaches the session; the bytes are replaced with `ipw61bp.b`.
            owner.cx(position, ipw61bp.b);
        }
    }
}
