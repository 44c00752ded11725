/*
 * Builds a MIME message from plain text and HTML, embedding referenced images, linked files and
 * attachments as related parts. HTML given through x, or read from a file by ab, goes to LoadHtml.
 * When the parseHtml flag is set, the parser calls back into w, kd, kc, ke and the other handlers
 * at the end of the class. Those handlers rebuild htmlText, derive a whitespace-collapsed
 * plainText, and swap relative IMG SRC, LINK HREF and BODY BACKGROUND values for cid: references
 * registered in the image and linked lists. Build, reached through p (format 1) or ed (format 0),
 * turns both texts and the registered files into numbered parts, writes them through a temporary
 * file and hands headers and body to the base class.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core {
internal class ipw61a2 : ipw61ch {
  /// <summary>
  /// Text part: collected from the HTML by the parser callbacks, or set directly through p(ipw61s);
  /// outside PRE its whitespace is collapsed.
  /// </summary>
  private j2cs.ipw61r plainText;
  /// <summary>
  /// HTML part: a copy of the input when parsing is off, otherwise the HTML rebuilt tag by tag with
  /// relative resource references rewritten to cid: values.
  /// </summary>
  private j2cs.ipw61r htmlText;
  private ipw61d4 parser;
  /// <summary>
  /// Receives forwarded events; it stays null when ctl is not an ipw61dl, and then the event
  /// overrides do nothing.
  /// </summary>
  private ipw61dl owner;

  public ipw61a2(Object ctl, Object formInstance) : base(ctl, formInstance)
  {
    if (ctl is ipw61dl){

      owner = (ipw61dl) ctl;
    }
    plainText = new j2cs.ipw61r();
    htmlText = new j2cs.ipw61r();
    // The parser is given this instance, which is how its callbacks reach w, kd, kc and the other
    // handlers below.
    parser = new ipw61cs(null, formInstance, this);
  }
  /// <summary>
  /// Format 1 builds the whole message; ed passes format 0, which only reaches cy.
  /// </summary>
  public override void p() {
    cv(1);
  }
  public void ed() {
    cv(0);
  }
  public void cv(int format) {
    Build(format);
  }
  public ipw61s ec() {
    // otherHeaders, set through q, is placed in front of the built headers when av is called in
    // Build.
    ipw61s retval = otherHeaders;
    return retval;
  }
  private bool parseHtml = false;
  private bool inPre = false;
  /// <summary>
  /// Nonzero while a format-1 build runs; a second build is rejected with error 166 until Build's
  /// finally resets this to 0.
  /// </summary>
  private int activeFormat = 0;
  public void q(ipw61s alternatetext) {
    otherHeaders = ipw61b2.v(alternatetext);
  }
  /// <summary>
  /// Format 0 calls cy, format 1 builds the message, and any other value does nothing.
  /// </summary>
  private void Build(int format) {
    if ((format == 0)) {
      cy();
      return;
    }
    else if ((format == 1)) {
      // The check and set of activeFormat sit between ipw61g.d and ipw61g.c on s, with c in a
      // finally so it runs even when 166 is thrown.
      ipw61g.d(((ipw61bp)this).s);
      try {
        if ((activeFormat != 0)) {
          throw new ipw61e6(166);
        }
        e6();
        activeFormat = format;
      }
      finally
      {
        ipw61g.c(((ipw61bp)this).s);
      }
      // One text part plus one part per image, attachment and linked file: 2 images, 1 attachment
      // and 1 linked file give 5, with the text at part 0, images at 1-2, the attachment at 3 and
      // the linked file at 4.
      int numFiles = 1 + ej() + ee() + LinkedCount();
      ipw61t tmpfile = null;
      ipw61i partmessage = null;
      bool fileaddedtodisk = false;
      ipw61i messageheader = new ipw61i(null, ((ipw61bp)this).s);
      try {
        if ((numFiles == 1) && (htmlText.f() == 0)) {
          // Simple form; no attachments or alternate text
          base.p(plainText.g());
          av(ec());
        }
        else {
          messageheader.bt(ipw61s.e("MaxParts=" + numFiles + 3));
          messageheader.de(numFiles);
          messageheader.t(ipw61s.e("multipart/related"));
          if (htmlText.f() > 0) {
            // There is an alternate text format - embed them both into
            // an alternative content block
            partmessage = new ipw61i(null, ((ipw61bp)this).s);
            partmessage.de(2);
            partmessage.c(hg());
            partmessage.t(ipw61s.e("multipart/alternative"));
            // Inner part 0 is plain text and part 1 is HTML; both get a charset parameter only
            // when q.ai() is non-empty.
            partmessage.h5(0, ((ipw61bp)this).q.z(plainText.g()));
            partmessage.ic(0, ipw61s.e("text/plain"));
            partmessage.hl(0, 1);
            partmessage.h5(1, ((ipw61bp)this).q.z(htmlText.g()));
            partmessage.hl(1, 1);
            partmessage.ic(1, ipw61s.e("text/html"));
            ipw61s charset = ((ipw61bp)this).q.ai();
            if (charset.s() > 0) {
              partmessage.ie(0, ipw61s.l(ipw61s.l(ipw61s.e("charset=\""), charset), ipw61s.e("\"")));
              partmessage.ie(1, ipw61s.l(ipw61s.l(ipw61s.e("charset=\""), charset), ipw61s.e("\"")));
            }
            partmessage.dd(4);
            // The alternative block's ee and ei results fill part 0 of the outer multipart/related
            // message.
            messageheader.h5(0, partmessage.ee());
            messageheader.hl(0, 4);
            messageheader.h9(0, partmessage.ei());
          }
          else {
            // Only one text content type
            if ((((ipw61bp)this).q.ai().s() != 0)) {
              // The developer supplied a character set for the MIME message,
              // so we will have to make sure to specify it within the MIME
              // partition. Either way its safe to specify it.
              messageheader.hl(0, 0);
              messageheader.ie(0, ipw61s.l(ipw61s.l(ipw61s.e("charset=\""), ((ipw61bp)this).q.ai()), ipw61s.e("\"")));
            }
            else {
              messageheader.hl(0, 1);
            }
            messageheader.ic(0, ipw61s.e("text/plain"));
            messageheader.h5(0, plainText == null ? ipw61bp.b : ((ipw61bp)this).q.z(plainText.g()));
          }
          // Runs only when there are files; the three loops share filecounter, so parts are
          // numbered one after another after part 0.
          if ((numFiles > 1)) {
            j2cs.ipw61r disposition = new j2cs.ipw61r();
            int filecounter = 0;
            // Images use the 1-based accessors: c0 yields the CID from imageCids, wrapped in angle
            // brackets for ib, and c3 the type registered from the extension. The disposition
            // holds only the file name, e.g. name="logo.gif" for C:\img\logo.gif.
            for(int i = filecounter = 1; i <= ej(); i++) {
              ipw61s input = cz(i);
              input = ResolvePath(input);
              // A missing file throws error 303 and no further parts are added.
              CheckFileExists(input);
              ipw61s contenttype = c0(i);
              messageheader.ia(filecounter, input);
              messageheader.ib(filecounter, ipw61s.l(ipw61s.l(ipw61s.e("<"), contenttype), ipw61s.e(">")));
              messageheader.hl(filecounter, 2);
              disposition.d(0);
              disposition.i("name=\"" + new System.IO.FileInfo(ipw61s.c(input)).Name + "\"");
              messageheader.hl(filecounter, 2);
              messageheader.ic(filecounter, c3(i));
              messageheader.ie(filecounter, disposition.g());
              messageheader.h8(filecounter, ipw61s.e("inline"));
              filecounter++;
            }
            // Attachments get no content ID and are always labelled application/binary, with a
            // name-only disposition.
            for(int i = 1; i <= ee(); i++) {
              ipw61s input = cy(i);
              input = ResolvePath(input);
              CheckFileExists(input);
              disposition.d(0);
              disposition.i("name=\"" + new System.IO.FileInfo(ipw61s.c(input)).Name + "\"");
              messageheader.ia(filecounter, input);
              messageheader.hl(filecounter, 2);
              messageheader.ic(filecounter, ipw61s.e("application/binary"));
              messageheader.ie(filecounter, disposition.g());
              filecounter++;
            }
            // Linked files use 0-based indexes; passing a valid i to LinkedCid skips the path
            // search and returns the CID stored at that slot, making one with MakeCid if the slot
            // is still null.
            for(int i = 0; i < linkedPaths.g(); i++) {
              ipw61s filesrc = LinkedPath(i);
              ipw61s filecid = LinkedCid(i, filesrc);
              filesrc = ResolvePath(filesrc);
              CheckFileExists(filesrc);
              messageheader.ia(filecounter, filesrc);
              messageheader.ib(filecounter, ipw61s.l(ipw61s.l(ipw61s.e("<"), filecid), ipw61s.e(">")));
              messageheader.hl(filecounter, 2);
              ipw61s filenameext = ipw61s.e("");
              if(filesrc.h(".") >= 0){
                filenameext = ipw61s.e(filesrc.o(filesrc.j(".")));
              }
              // A .css extension gets text/css with hl 1; other linked files keep hl 2 and the
              // type chosen when the file was registered.
              if(filenameext.g(".css")) {
                messageheader.hl(filecounter, 1);
                messageheader.ic(filecounter, ipw61s.e("text/css"));
              }
              else {
                messageheader.hl(filecounter, 2);
                messageheader.ic(filecounter, LinkedType(i));
              }
              filecounter++;
            }
          }
          // The parts are written to a temporary file whose path goes to dy and bl; the file is
          // deleted in the finally below.
          tmpfile = ipw61t.a("ipw", "tmp");
          messageheader.dy(ipw61b2.t(ipw61s.e(tmpfile.h())));
          messageheader.dd(3);
          av(ipw61s.l(ec(), messageheader.ei()));
          // The body passed here is only the preamble line, set off by ipw61bp.g on each side.
          base.p(ipw61s.l(ipw61s.l(ipw61s.l(ipw61bp.g, ipw61s.e("This is a message encoded in MIME format.")), ipw61bp.g), ipw61bp.g));
          bl(ipw61s.e(tmpfile.h()));
        }
        base.cv(3);
      }
      catch (ipw61bn ex) {
        n(ex);
      }
      finally {
        // a is read before the temporary file is deleted, because de forwards only while a is
        // null; after cleanup and f8 the stored value is rethrown.
        ipw61bn szE = a;
        if ((tmpfile != null)) {
          try {
            tmpfile.g();
          }
          catch (Exception e) {
            // A failed delete is reported through de as error 304, not thrown.
            de(new ipw61e5(304, ipw61s.l(ipw61s.l(ipw61s.e("Could not delete temporary file \""), tmpfile.f()), ipw61s.e("\"."))));
          }
          tmpfile = null;
        }
        ipw61g.d(((ipw61bp)this).s);
        try {
          // Reset under the same ipw61g pair as the check, so a later build can start even after a
          // failure.
          activeFormat = 0;
          f8();
          if (szE != null) {
            throw szE;
          }
        }finally
        {
          ipw61g.c(((ipw61bp)this).s);
        }
      }
    }
  }
  /// <summary>
  /// Handles the CurrentDirectory setting: when mi.b() is true the current value is returned,
  /// otherwise mi.d() becomes the new value and ipw61bp.d is returned. Every other name goes to the
  /// base class.
  /// </summary>
  protected internal override ipw61s c9(ipw61en mi) {
    if (mi.a(ipw61s.e("CurrentDirectory"))) {
      if (mi.b()) {
        return ea();
      }
      else {
        y(mi.d());
      }
    }
    else {
      return base.c9(mi);
    }
    return ipw61bp.d;
  }
  /// <summary>
  /// Throws error 303 naming the path when ipw61t.i() is false for it.
  /// </summary>
  private void CheckFileExists(ipw61s path) {
    ipw61t file = new ipw61t(ipw61s.c(path));
    if (!file.i()) {
      throw new ipw61e5(303, ipw61s.l(ipw61s.l(ipw61s.e("File '"), path), ipw61s.e("' does not exist.")));
    }
  }
  /// <summary>
  /// Images and linked files each keep three parallel lists (paths, CIDs, types) that c1 and
  /// SetLinkedCount size together, so entry n of one list matches entry n of the others.
  /// </summary>
  private ipw61o imagePaths = new ipw61o();
  private ipw61o imageCids = new ipw61o();
  private ipw61o imageTypes = new ipw61o();
  private ipw61o linkedPaths = new ipw61o();
  private ipw61o linkedCids = new ipw61o();
  private ipw61o linkedTypes = new ipw61o();
  /// <summary>
  /// Attachment file names, addressed 1-based by cy and ib.
  /// </summary>
  private ipw61o attachments = new ipw61o();
  public void c2(int length) {
    attachments.c(length);
  }
  public int ee() {
    int retval = attachments.g();
    return retval;
  }
  public void ib(int index, ipw61s attachdata) {
    // Indexes are 1-based: with 3 attachments only 1 to 3 pass, anything else throws 158, and
    // --index turns the value into the list's 0-based slot.
    if (index < 1 || index > ee()) {
      throw new ipw61a0(158);
    }
    attachments.j(attachdata, --index);
  }
  public ipw61s cy(int index) {
    if (index < 1 || index > ee()) {
      throw new ipw61a0(158);
    }
    return (ipw61s) attachments.b(--index);
  }

  /// <summary>
  /// Grows the list by one, then fills the new last slot through ib.
  /// </summary>
  public void v(ipw61s attachdata) {
    c2(ee() + 1);
    ib(ee(), attachdata);
  }
  /// <summary>
  /// Called first in LoadHtml, so the image and linked lists are sized to 0 before the parser
  /// registers files again.
  /// </summary>
  private void ClearEmbedded() {
    c1(0);
    SetLinkedCount(0);
  }
  private ipw61s otherHeaders = ipw61bp.d;
  private ipw61s htmlFileName = ipw61bp.d;
  private ipw61s currentDirectory = ipw61bp.d;
  /// <summary>
  /// Without parseHtml the input is copied to htmlText and no plain text or embedded files are
  /// derived. With it, the parser runs and fills both texts and the file lists through the
  /// callbacks.
  /// </summary>
  private void LoadHtml(ipw61s formdata) {
    ClearEmbedded();
    plainText.d(0);
    htmlText.d(0);
    // Resets PRE state, so an unclosed PRE in earlier HTML does not keep whitespace in the new
    // text.
    inPre = false;
    if(!parseHtml){
      htmlText.i(ipw61s.c(formdata));
    }
    else if (formdata.s() > 0 || htmlFileName.s() >= 0) {
      parser.a6();
      parser.bs(hi());
      parser.v(formdata);
      parser.eu();
    }
  }
  public int ej() {
    int retval = imagePaths.g();
    return retval;
  }
  public void c1(int length) {
    imagePaths.c(length);
    imageCids.c(length);
    imageTypes.c(length);
  }
  /// <summary>
  /// The image accessors are 1-based and turn any list error into error 301.
  /// </summary>
  public ipw61s c0(int index) {
    try {
      return (ipw61s) imageCids.b(--index);
    }
    catch (Exception e) {
      throw new ipw61a0(301);
    }
  }
  /// <summary>
  /// Stores into imageCids, despite the parameter name.
  /// </summary>
  public void ic(int index, ipw61s contenttype) {
    try {
      imageCids.j(contenttype, --index);
    }
    catch (Exception e) {
      throw new ipw61a0(301);
    }
  }
  public ipw61s cz(int index) {
    try {
      return (ipw61s) imagePaths.b(--index);
    }
    catch (Exception e) {
      throw new ipw61a0(301);
    }
  }
  public void id(int index, ipw61s attachdata) {
    try {
      imagePaths.j(attachdata, --index);
    }
    catch (Exception e) {
      throw new ipw61a0(301);
    }
  }
  public ipw61s c3(int index) {
    try {
      return (ipw61s) imageTypes.b(--index);
    }
    catch (Exception e) {
      throw new ipw61a0(301);
    }
  }
  /// <summary>
  /// Stores into imageTypes, despite the parameter name.
  /// </summary>
  public void ia(int index, ipw61s disposition) {
    try {
      imageTypes.j(disposition, --index);
    }
    catch (Exception e) {
      throw new ipw61a0(301);
    }
  }
  public ipw61s ei() {
    ipw61s retval = htmlText.g();
    return retval;
  }
  public void x(ipw61s formData) {
    LoadHtml(formData);
  }
  public ipw61s ea() {
    ipw61s retval = currentDirectory;
    return retval;
  }
  public void y(ipw61s value) {
    currentDirectory = value;
  }
  /// <summary>
  /// Rooted paths pass through unchanged; relative ones are combined with currentDirectory through
  /// ipw61t.
  /// </summary>
  private ipw61s ResolvePath(ipw61s path) {
    ipw61s retval;
    if (System.IO.Path.IsPathRooted(ipw61s.c(path))) {
      retval = path;
    }
    else {
      retval = ipw61s.e((new ipw61t(ipw61s.c(currentDirectory), ipw61s.c(path))).h());
    }
    return retval;
  }
  private int LinkedCount() {
    int retval = linkedPaths.g();
    return retval;
  }
  private void SetLinkedCount(int length) {
    linkedPaths.c(length);
    linkedCids.c(length);
    linkedTypes.c(length);
  }

  public ipw61s eg() {
    ipw61s retval = htmlFileName;
    return retval;
  }
  /// <summary>
  /// Stores the file name, reads the file in 2048-byte chunks and then loads the collected text as
  /// HTML; an empty name skips reading and loads empty text.
  /// </summary>
  public void ab(ipw61s filesrc) {
    htmlFileName = ipw61b2.x(filesrc);
    j2cs.ipw61r result = new j2cs.ipw61r();
    if (filesrc.s() > 0) {
      ipw61l stream = null;
      try {
        stream = new ipw61l(ipw61s.c(filesrc));
        int count = 0;
        byte[] buf = new byte[2048];
        while ((count = stream.a(buf)) > 0) {
          result.i(ipw61s.c(ipw61b2.ay(buf, 0, count)));
        }
        // currentDirectory becomes filesrc cut one past the position h returns for ipw61t.d().
        y(ipw61s.e(filesrc.d(0, filesrc.h(ipw61t.d()) + 1)));
      }
      catch (Exception e) {
        // Any failure while opening or reading becomes error 303; errors while closing, in the
        // finally, are ignored.
        throw new ipw61e5(303, ipw61s.l(ipw61s.l(ipw61s.e("Could not open/read file \""), filesrc), ipw61s.e("\".")));
      }
      finally {
        try {
          if(stream != null){
            stream.w();
          }
        }
        catch(Exception e) {}
      }
    }
    LoadHtml(result.g());
  }
  /// <summary>
  /// Letters and digits are kept; every other character goes to j as its int code, e.g. the '.' in
  /// a.gif is passed as 46.
  /// </summary>
  private ipw61s MakeCid(ipw61s value) {
    j2cs.ipw61r buf = new j2cs.ipw61r();
    int charbuf;
    char c;
    for(charbuf = 0; charbuf < value.s(); charbuf++) {
      c = value.p(charbuf);
      if(char.IsLetterOrDigit(c)) {
        buf.a(c);
      }
      else {
        buf.j((int)c);
      }
    }
    ipw61s retval = buf.g();
    return retval;
  }
  /// <summary>
  /// The list named cids receives the paths and srclist the CIDs. An index of -1 or past the end
  /// makes n search the paths, and only a -1 result appends the path, a new CID and a type from the
  /// extension (.JPEG gives image/jpeg, .png gives application/binary). A file referenced twice
  /// therefore keeps one entry and one CID.
  /// </summary>
  private ipw61s RegisterFile(int index, ipw61o cids, ipw61o srclist, ipw61o contenttypes, ipw61s filesrc) {
    filesrc = ipw61b2.au(3, filesrc);
    if (index == -1 || index >= cids.g()) {
      index = cids.n(filesrc);
    }
    if (index == -1) {
      cids.q(filesrc);
      srclist.q(this.MakeCid(filesrc));
      ipw61s ext = ipw61s.e(filesrc.j(".") >= 0 ? filesrc.o(filesrc.j(".")) : "");
      if (ext.i(".GIF")) {
        contenttypes.q(ipw61s.e("image/gif"));
      }
      else if (ext.i(".JPG") || ext.i(".JPEG")) {
        contenttypes.q(ipw61s.e("image/jpeg"));
      }
      else { //default
        contenttypes.q(ipw61s.e("application/binary"));
      }
      index = cids.g() - 1;
    }
    ipw61s retval = (ipw61s) srclist.b(index);
    // Fills in a CID when the slot at index is still null.
    if (retval == null) {
      srclist.j(retval = this.MakeCid(filesrc), index);
    }
    return retval;
  }
  private ipw61s ImageCid(int index, ipw61s filesrc) {
    ipw61s retval = RegisterFile(index, imagePaths, imageCids, imageTypes, filesrc);
    return retval;
  }
  private ipw61s LinkedCid(int index, ipw61s filesrc) {
    ipw61s retval = RegisterFile(index, linkedPaths, linkedCids, linkedTypes, filesrc);
    return retval;
  }
  private ipw61s LinkedPath(int index) {
    ipw61s retval = (ipw61s) linkedPaths.b(index);
    return retval;
  }
  private ipw61s LinkedType(int index) {
    ipw61s retval = (ipw61s) linkedTypes.b(index);
    return retval;
  }
  public ipw61s eb() {
    ipw61s retval = plainText.g();
    return retval;
  }
  /// <summary>
  /// A null value skips the append.
  /// </summary>
  public void p(ipw61s value) {
    plainText.d(0);
    if (value != null) {
      plainText.i(ipw61s.c(value));
    }
  }
  public bool ef() {
    bool retval = parseHtml;
    return retval;
  }
  public void ce(bool value) {
    parseHtml = value;
  }
  /// <summary>
  /// The event overrides forward to owner when it is set; all of them except db also require a to
  /// be null.
  /// </summary>
  public override void db(ipw61s reason, int code, ipw61s description, ipw61s uRL) {
    if (owner != null) {
      owner.bw(reason, code, description);
    }
  }
  public override void de(ipw61bn ex) {
    if (owner != null && a == null) {
      owner.bw(ex.b(), ex.da());
    }
  }
  public override void q(int eType, ipw61s message) {
    if (owner != null && a == null) {
      owner.bx(eType, message);
    }
  }
  public override void r() {
    if (owner != null && a == null) {
      owner.bx();
    }
  }

  public override void cx(long lngFormat, byte[] content) {
    if (owner != null && a == null) {
      owner.bw(lngFormat);
    }
  }
  public override void s() {
    if (owner != null && a == null) {
      owner.bw();
    }
  }
  /// <summary>
  /// Text handler: HTML gets the characters as they are, while plain text collapses each run of
  /// space, tab, CR and LF to one space outside PRE; e.g. "a \r\n b" gives plain "a b". spaced
  /// starts true when plain text already ends in a space or newline, so runs are collapsed across
  /// calls.
  /// </summary>
  internal void w(ipw61s text) {
    bool spaced = false;
    if (this.plainText.f() > 0) {
      char ch = this.plainText.e(this.plainText.f() - 1);
      if (ch == ' ' || ch == '\n') {
        spaced = true;
      }
    }
    for (int i = 0; i < text.s(); i++) {
      char c = text.p(i);
      switch (c) {
        case '\t':
        case '\n':
        case '\r':
        case ' ': {
          this.htmlText.a(c);
          if (this.inPre) {
            this.plainText.a(c);
          }
          else {
            if (spaced) {
              continue;
            }
            this.plainText.a(' ');
          }
          spaced = true;
          continue;
        }
        case '\u0001': {
          this.plainText.a('\u003c');
          spaced = false;
          this.htmlText.i("&lt;");
          continue;
        }
        case '\u0002': {
          this.plainText.a('\u003e');
          spaced = false;
          this.htmlText.i("&gt;");
          continue;
        }
        case '\u0003': {
          this.plainText.a('\u0026');
          spaced = false;
          this.htmlText.i("&amp;");
          continue;
        }
        // nbsp counts as a space in plain text, so whitespace right after it is dropped.
        case '\u0004': {
          this.plainText.a(' ');
          spaced = true;
          this.htmlText.i("");
          continue;
        }
        case '\u0005': {
          this.plainText.a('\"');
          spaced = false;
          this.htmlText.i("&quot;");
          continue;
        }
        case '\u0006':
        case '\u0007':
        case '\b':
        case '\u000b':
        case '\f':
        default: {
          this.plainText.a(c);
          spaced = false;
          this.htmlText.a(c);
          continue;
        }
      }
    }
  }
  internal void ho(ipw61s name, ipw61s value) {
  }
  internal void ad(ipw61s text) {
  }
  /// <summary>
  /// Appends raw text to HTML only, first adding a space to plain text unless it already ends in a
  /// space or newline.
  /// </summary>
  internal void aa(ipw61s text) {
    if (this.plainText.f() > 0) {
      char ch = this.plainText.e(this.plainText.f() - 1);
      if (ch != ' ' && ch != '\n') {
        this.plainText.a(' ');
      }
    }
    this.htmlText.i(ipw61s.c(text));
  }
  /// <summary>
  /// For lt, gt, amp, nbsp and quot, the buffer is given a one-character marker through h(0, ...)
  /// and d(1), which w and kd map back; other entities leave the buffer untouched.
  /// </summary>
  internal void ke(ipw61s entity, j2cs.ipw61r buffer) {
    if (entity.i("lt")) {
      buffer.h(0, '\u0001');
    }
    else if (entity.i("gt")) {
      buffer.h(0, '\u0002');
    }
    else if (entity.i("amp")) {
      buffer.h(0, '\u0003');
    }
    else if (entity.i("nbsp")) {
      buffer.h(0, '\u0004');
    }
    else if (entity.i("quot")) {
      buffer.h(0, '\u0005');
    }
    else {
      return;
    }
    buffer.d(1);
  }
  /// <summary>
  /// Start-tag handler: writes the tag into htmlText, registering files for relative references. It
  /// then adds line breaks to plain text: a blank line for P, one line for BR, LI, DT, DD, UL,
  /// H1-H9 and DIV.
  /// </summary>
  internal void kd(ipw61s ns, ipw61s uri, ipw61s tagName, bool isEmpty)
{
    this.htmlText.i("<").i(ipw61s.c(tagName));
    bool bImage = tagName.i("IMG");
    bool bLink = tagName.i("LINK");
    bool bBody = tagName.i("BODY");
    if (tagName.i("PRE")) {
      this.inPre = true;
    }
    for (int i = 1; i <= this.parser.et(); ++i) {
      ipw61s attrName = this.parser.cv(i);
      ipw61s attrValue = this.parser.cw(i);
      this.htmlText.i(ipw61s.c(ipw61s.l(ipw61s.e(" "), attrName)));
      // An attribute without a value is written as a bare name.
      if (attrValue.s() <= 0) {
        continue;
      }
      // Values containing :// count as absolute and are not embedded.
      bool bAbs = attrValue.j("://") >= 0;
      // Single quotes are chosen when j finds a double quote past position 0, otherwise double
      // quotes.
      char quote = attrValue.j("\"") > 0 ? '\'' : '\"';
      this.htmlText.i("" + '=' + quote);
      if (bImage && !bAbs && attrName.i("SRC")) {
        this.htmlText.i(ipw61s.c(ipw61s.l(ipw61s.e("cid:"), this.ImageCid(-1, attrValue))));
      }
      else if (bLink && !bAbs && attrName.i("HREF") && attrValue.p(0) != '/') {
        this.htmlText.i(ipw61s.c(ipw61s.l(ipw61s.e("cid:"), this.LinkedCid(-1, attrValue))));
      }
      else if (bBody && !bAbs && attrName.i("BACKGROUND")) {
        this.htmlText.i(ipw61s.c(ipw61s.l(ipw61s.e("cid:"), this.LinkedCid(-1, attrValue))));
      }
      else {
        // Other values have the entity markers written back as entities.
        char[] chars = ipw61s.c(attrValue).ToCharArray();
        for(int j = 0; j < chars.Length; j++) {
          switch (chars[j]) {
            case '\u0001': {
              this.htmlText.i("&lt;");
              continue;
            }
            case '\u0002': {
              this.htmlText.i("&gt;");
              continue;
            }
            case '\u0003': {
              this.htmlText.i("&amp;");
              continue;
            }
            case '\u0004': {
              this.htmlText.i("");
              continue;
            }
            case '\u0005': {
              this.htmlText.i("&quot;");
              continue;
            }
            default: {
              this.htmlText.a(chars[j]);
              continue;
            }
          }
        }
      }
      this.htmlText.a(quote);
    }
    this.htmlText.i(">");
    if (tagName.i("P")) {
      this.plainText.i("\r\n\r\n");
    }
    else if (tagName.i("BR") || tagName.i("LI") || tagName.i("DT") || tagName.i("DD") || tagName.i("UL") || tagName.i("H1") || tagName.i("H2") || tagName.i("H3") || tagName.i("H4") || tagName.i("H5") || tagName.i("H6") || tagName.i("H7") || tagName.i("H8") || tagName.i("H9") || tagName.i("DIV")) {
      this.plainText.i("\r\n");
    }
  }
  /// <summary>
  /// Ends PRE mode and writes the end tag into HTML only.
  /// </summary>
  internal void kc(ipw61s ns, ipw61s uri, ipw61s tagName, bool isEmpty)
{
    if (tagName.i("PRE")) {
      this.inPre = false;
    }
    this.htmlText.i(ipw61s.c(ipw61s.l(ipw61s.e("</"), ipw61s.l(tagName, ipw61s.e(">")))));
  }
  /// <summary>
  /// This and the remaining handlers copy processing instructions, comments, marked sections and
  /// declarations to HTML unchanged; plain text gets nothing from them.
  /// </summary>
  internal void z(ipw61s instruction) {
    this.htmlText.i(ipw61s.c(ipw61s.l(ipw61s.e("<?"), ipw61s.l(instruction, ipw61s.e(">")))));
  }
  internal void ac(ipw61s comment) {
    this.htmlText.i(ipw61s.c(ipw61s.l(ipw61s.e("<!--"), ipw61s.l(comment, ipw61s.e("-->")))));
  }
  internal void hn(ipw61s name, ipw61s data) {
    this.htmlText.i(ipw61s.c(ipw61s.l(ipw61s.e("<![ "), ipw61s.l(name, ipw61s.l(ipw61s.e(" ["), ipw61s.l(data, ipw61s.e("]]>")))))));
  }
  internal void u(ipw61s declaration) {
    this.htmlText.i(ipw61s.c(ipw61s.l(ipw61s.e("<!"), ipw61s.l(declaration, ipw61s.e(">")))));
  }
}
}
