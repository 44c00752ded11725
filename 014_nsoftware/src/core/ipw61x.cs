/*
 * Builds a message from a plain-text body and file attachments held in an ipw61i encoder, where
 * part 0 is the body and parts 1 to n are the attachments. Setters change those parts only while
 * encoded is false. p() runs the send action: it marks the component busy under the lock s,
 * encodes once through d9, and calls base.cv(3). It then always calls base.cv(2), deletes any temp
 * file, and resets encoded and state. Events from the base class are forwarded to listener when
 * the host implements ipw61b1.
 */
namespace nsoftware.core {
    using System;

internal class ipw61x : ipw61ch
{
    public ipw61x(object host, object runtime) : base(host, runtime)
    {
        // If the host does not implement ipw61b1, listener stays null and every event override
        // does nothing.
        if (host is ipw61b1)
            this.listener = (ipw61b1)(host);
         
        this.encoder = new ipw61i(null, runtime);
        this.encoder.c3(1000);
        try
        {
            // Starts the encoder with one part, the body. An error here is ignored.
            this.cu(0);
        }
        catch (ipw61bn)
        {
        }

    }
    
    /// <summary>
    /// Appends an attachment. With 2 attachments, for example, index becomes 3 and cu(3) grows the
    /// encoder to 4 parts before slot 3 is filled.
    /// </summary>
    public void o(nsoftware.core.j2cs.ipw61s file)
    {
        if (encoded)
            throw new ipw61e6(166);

        int index = this.d8() + 1;
        this.cu(index);
        this.h8(index, file);
    }
    
    public override void p()
    {
        this.cv(1);
    }
    
    public void ed()
    {
        this.cv(0);
    }
    
    /// <summary>
    /// True only while no send is running.
    /// </summary>
    public bool eh()
    {
        bool idle = (this.state == 0);
        return idle;
    }
    
    public void cv(int action)
    {
        this.RunAction(action);
    }
    
    /// <summary>
    /// The default sends the encoded output through a temp file. Subclasses can override this to
    /// encode in memory.
    /// </summary>
    protected internal virtual bool ea()
    {
        bool useTempFile = true;
        return useTempFile;
    }
    
    /// <summary>
    /// Encodes at most once per send, because encoded stays true until the finally block in
    /// RunAction clears it.
    /// </summary>
    protected internal void d9()
    {
        if (!this.encoded)
            this.EncodeMessage(this.ea());
         
    }
    
    private void EncodeMessage(bool useTempFile)
    {
        if (this.encoded)
            throw new ipw61e6(166);

        // Only messages with attachments are MIME-encoded. A body alone is passed through as plain
        // text.
        if (this.d8() > 0)
        {
            if (useTempFile)
            {
                // The encoder writes to a new temp file. The encoder's headers are added to em(),
                // the base body becomes a short MIME preamble, and the file path is handed to bl.
                this.tempFile = nsoftware.core.j2cs.ipw61t.a("ipw", "tmp");
                this.encoder.dy(nsoftware.core.ipw61b2.t(nsoftware.core.j2cs.ipw61s.e(this.tempFile.h())));
                this.encoder.dd(3);
                this.av(nsoftware.core.j2cs.ipw61s.l(this.em(), this.encoder.ei()));
                base.p(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.ipw61bp.g, nsoftware.core.j2cs.ipw61s.e("This is a message encoded in MIME format.")), nsoftware.core.ipw61bp.g), nsoftware.core.ipw61bp.g));
                this.bl(nsoftware.core.j2cs.ipw61s.e(this.tempFile.h()));
            }
            else
            {
                // In-memory encoding appends the encoded text ee(), converted with the charset
                // q.ai(), after the same preamble.
                this.encoder.ec();
                this.av(nsoftware.core.j2cs.ipw61s.l(this.em(), this.encoder.ei()));
                base.p(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.ipw61bp.g, nsoftware.core.j2cs.ipw61s.e("This is a message encoded in MIME format.")), nsoftware.core.ipw61bp.g), nsoftware.core.ipw61bp.g), nsoftware.core.ipw61b2.am(this.encoder.ee(), ((ipw61bp)this).q.ai())));
            }

        }
        else
        {
            base.p(this.eb());
            this.bl(nsoftware.core.ipw61bp.d);
        }

        this.encoded = true;
    }
    
    /// <summary>
    /// Action 0 calls cy(). Action 1 sends. Any other value does nothing.
    /// </summary>
    private void RunAction(int action)
    {
        if ((action == 0))
        {
            this.cy();
        }
         else
        {
            if ((action == 1))
            {
                nsoftware.core.j2cs.ipw61g.d(((ipw61bp)this).s);
                try
                {
                    // Checking and setting state inside the same lock means a second concurrent
                    // send fails with 166 instead of starting.
                    if ((this.state != 0))
                        throw new ipw61e6(166);

                    this.e6();
                    this.state = action;
                }
                finally
                {
                    nsoftware.core.j2cs.ipw61g.c(((ipw61bp)this).s);
                }

                try
                {
                    try
                    {
                        this.d9();
                        base.cv(3);
                    }
                    catch (ipw61bn error)
                    {
                        // Errors from encoding or sending go to n rather than propagating, so the
                        // cleanup below still runs in full.
                        this.n(error);
                    }
                }
                finally
                {
                    // The error from hd() is read before the close step and passed to n again
                    // after any close error.
                    ipw61bn pending = this.hd();
                    try
                    {
                        base.cv(2);
                    }
                    catch (ipw61bn closeError)
                    {
                        this.n(closeError);
                    }

                    this.n(pending);
                    if ((this.tempFile != null))
                    {
                        try
                        {
                            this.tempFile.g();
                        }
                        catch (System.Exception)
                        {
                            // A failed delete is reported as a code 304 warning through de and
                            // does not fail the send.
                            this.de(new ipw61e5(304, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("Could not delete temporary file \""), this.tempFile.f()), nsoftware.core.j2cs.ipw61s.e("\"."))));
                        }
                    }

                    // Clearing encoded lets the setters work again and makes the next send
                    // re-encode.
                    this.encoded = false;
                    nsoftware.core.j2cs.ipw61g.d(((ipw61bp)this).s);
                    try
                    {
                        this.state = 0;
                        this.f8();
                        // The stored error is thrown only after state is back to 0 and f8 has run,
                        // so the component is idle even when a send fails.
                        if ((object)((ipw61b6)this).a != null)
                            throw ((ipw61b6)this).a;
                    }
                    finally
                    {
                        nsoftware.core.j2cs.ipw61g.c(((ipw61bp)this).s);
                    }
                }
            }

        }
    }
    
    public nsoftware.core.j2cs.ipw61s ec()
    {
        nsoftware.core.j2cs.ipw61s headers = nsoftware.core.j2cs.ipw61s.e("");
        return headers;
    }
    
    public void q(nsoftware.core.j2cs.ipw61s headers)
    {
        throw new System.SystemException("The OtherHeaders property is not supported in FileMailer.");
    }
    
    /// <summary>
    /// Part 0 is the body, so the attachment count is the part count minus one.
    /// </summary>
    public int d8()
    {
        int count = this.encoder.eg() - 1;
        return count;
    }
    
    public void cu(int count)
    {
        if (this.encoded)
            throw new ipw61e6(166);

        // Negative counts mean no attachments. For example, cu(-5) gives 1 part and cu(3) gives 4
        // parts.
        this.encoder.de(count > -1 ? count + 1 : 1);
    }
    
    public nsoftware.core.j2cs.ipw61s cw(int index)
    {
        if (index < 1 || index > this.d8())
            throw new ipw61a0(158, nsoftware.core.j2cs.ipw61s.e("Attachment index must be between 1 and AttachmentCount."));

        nsoftware.core.j2cs.ipw61s file = this.encoder.df(index);
        return file;
    }
    
    public void h8(int index, nsoftware.core.j2cs.ipw61s file)
    {
        if (this.encoded)
            throw new ipw61e6(166);

        if (index < 1 || index > this.d8())
            throw new ipw61a0(158, nsoftware.core.j2cs.ipw61s.e("Attachment index must be between 1 and AttachmentCount."));

        // The slot is passed to dc before the new file is stored in it with ia.
        this.encoder.dc(index);
        this.encoder.ia(index, file);
    }
    
    /// <summary>
    /// Reads body part 0 and converts it with the charset. Any ipw61bn error yields an empty
    /// string.
    /// </summary>
    public nsoftware.core.j2cs.ipw61s eb()
    {
        try
        {
            nsoftware.core.j2cs.ipw61s body = nsoftware.core.ipw61b2.am(this.encoder.dk(0), ((ipw61bp)this).q.ai());
            return body;
        }
        catch (ipw61bn)
        {
            nsoftware.core.j2cs.ipw61s empty = nsoftware.core.j2cs.ipw61s.e("");
            return empty;
        }

    }
    
    public void p(nsoftware.core.j2cs.ipw61s text)
    {
        if (this.encoded)
            throw new ipw61e6(166);

        // A non-empty charset is written as a charset="..." parameter on part 0 together with
        // hl(0, 0). Otherwise hl(0, 1) is set.
        if (((ipw61bp)this).q.ai().s() != 0)
        {
            this.encoder.hl(0, 0);
            this.encoder.ie(0, nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.l(nsoftware.core.j2cs.ipw61s.e("charset=\""), ((ipw61bp)this).q.ai()), nsoftware.core.j2cs.ipw61s.e("\"")));
        }
        else
        {
            this.encoder.hl(0, 1);
        }

        this.encoder.ic(0, nsoftware.core.j2cs.ipw61s.e("text/plain"));
        // A null text stores ipw61bp.b. Other text is passed through q.z first.
        this.encoder.h5(0, text == null ? nsoftware.core.ipw61bp.b : ((ipw61bp)this).q.z(text));
    }
    
    /// <summary>
    /// The extra argument is not forwarded.
    /// </summary>
    public override void db(nsoftware.core.j2cs.ipw61s message, int code, nsoftware.core.j2cs.ipw61s detail, nsoftware.core.j2cs.ipw61s extra)
    {
        if (this.listener != null)
            this.listener.cm(message, code, detail);

    }
    
    public override void de(ipw61bn error)
    {
        if (this.listener != null)
            this.listener.cm(error.b(), error.da());

    }
    
    public override void q(int code, nsoftware.core.j2cs.ipw61s message)
    {
        if (this.listener != null)
            this.listener.cn(code, message);

    }
    
    public override void r()
    {
        if (this.listener != null)
            this.listener.cn();

    }
    
    public override void cx(long bytes, byte[] data)
    {
        if (this.listener != null)
            this.listener.cm(bytes);

    }
    
    public override void s()
    {
        if (this.listener != null)
            this.listener.cm();

    }
    
    private ipw61b1 listener = null;
    
    private ipw61i encoder = null;
    
    /// <summary>
    /// Holds 0 while idle and 1 during a send.
    /// </summary>
    private int state = 0;
    
    private nsoftware.core.j2cs.ipw61s defaultText = nsoftware.core.ipw61bp.d;
    
    private bool encoded = false;
    
    /// <summary>
    /// Set only by temp-file encoding, and deleted at the end of RunAction.
    /// </summary>
    private nsoftware.core.j2cs.ipw61t tempFile = null;
}
}
