/*
 * Supplies the message text for an error that was created without one. For codes 141 through 148,
 * da() fills om with a fixed FTP or transfer message. Any other code defers to the base class. The
 * result is kept in om, so the lookup runs only once per instance.
 */
namespace nsoftware.core {
internal class ipw61d7 : ipw61bn
{
    internal ipw61d7(int code, nsoftware.core.j2cs.ipw61s message) : base(code, message)
    {
    }
    
    /// <summary>
    /// Passes a null message so that da() fills in the text from the code later.
    /// </summary>
    internal ipw61d7(int code) : base(code, (nsoftware.core.j2cs.ipw61s)null)
    {
    }
    
    public override nsoftware.core.j2cs.ipw61s da()
    {
        // A message given to the constructor, or one already filled in, is kept and the code table
        // is skipped.
        if ((this.om == null))
        {
            {
                if ((this.ol == 141))
                {
                    this.om = nsoftware.core.j2cs.ipw61s.e("FTP protocol error.");
                }
                 else
                {
                    if ((this.ol == 142))
                    {
                        this.om = nsoftware.core.j2cs.ipw61s.e("Communication error.");
                    }
                     else
                    {
                        if ((this.ol == 143))
                        {
                            this.om = nsoftware.core.j2cs.ipw61s.e("Busy performing current action.");
                        }
                         else
                        {
                            if ((this.ol == 144))
                            {
                                // For example, ipw61d7(144) returns this text on the first call to
                                // da(), and later calls return the same cached object.
                                this.om = nsoftware.core.j2cs.ipw61s.e("Local file exists and overwrite is set to false.");
                            }
                             else
                            {
                                if ((this.ol == 145))
                                {
                                    this.om = nsoftware.core.j2cs.ipw61s.e("Can't open LocalFile for reading.");
                                }
                                 else
                                {
                                    if ((this.ol == 146))
                                    {
                                        this.om = nsoftware.core.j2cs.ipw61s.e("No remote file.");
                                    }
                                     else
                                    {
                                        if ((this.ol == 147))
                                        {
                                            this.om = nsoftware.core.j2cs.ipw61s.e("Data interface error.");
                                        }
                                         else
                                        {
                                            if ((this.ol == 148))
                                            {
                                                this.om = nsoftware.core.j2cs.ipw61s.e("Transfer aborted.");
                                            }
                                             else
                                            {
                                                // The base result is discarded, so the caller sees
                                                // only what base.da() stores in om.
                                                base.da();
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

        }

        nsoftware.core.j2cs.ipw61s message = this.om;
        return message;
    }
}
}
