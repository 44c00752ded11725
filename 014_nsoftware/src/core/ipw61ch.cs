/*
 * Runs an SMTP client session on top of ipw61bw: it keeps the message fields, builds a header
 * block from them, and sends the envelope commands, headers and body either over the live
 * connection or into a queue file. Public operations go through cv and DoAction. These allow one
 * action at a time via currentAction, open a connection when one is needed, and close it again
 * unless it was already open or the action was a plain connect. ji is the single path for each
 * command: it logs it, then either writes it to queueWriter or sends it and checks the server's
 * reply codes. Files queued by ah are later replayed by aw through SendQueuedFile, and progress,
 * errors and reply lines go to an ipw61cc owner when one was given.
 */
using System;
using nsoftware.core.j2cs;
namespace nsoftware.core{
  internal class ipw61ch : ipw61bw{
    /// <summary>
    /// Byte copies of the texts 220 and 250 and of ipw61bp.g appended to an empty string, built
    /// once for the whole class.
    /// </summary>
    protected internal static byte[] a=ipw61b2.s(ipw61s.e("220"));
    protected internal static byte[] b=ipw61b2.s(ipw61s.e("250"));
    protected internal static byte[] c=ipw61b2.s(ipw61s.l(ipw61s.e(""),ipw61bp.g));
    private ipw61s from;
    private ipw61s to;
    private ipw61s cc;
    private ipw61s bcc;
    private ipw61s replyTo;
    private ipw61s subject;
    private ipw61s otherHeaders;
    private ipw61s messageText;
    private bool connectFlag;
    /// <summary>
    /// Code of the action DoAction is running, where 0 means idle; DoAction refuses a second action
    /// while it is non-zero, and ji reads it to pass EXPN reply lines on while it is 5.
    /// </summary>
    private int currentAction=0;
    /// <summary>
    /// When non-empty, its address replaces the From address in the MAIL, SAML, SOML or SEND FROM
    /// command.
    /// </summary>
    private ipw61s returnPath=ipw61s.e("");
    private ipw61a7 messageDate=new ipw61a7();
    private ipw61cc owner=null;
    /// <summary>
    /// owner is set only when parent is an ipw61cc; otherwise every event method below drops its
    /// event. An ipw61bn thrown by bi or dv is ignored so construction still finishes, and
    /// ResetHeaders then sets every message field to its empty default.
    /// </summary>
    public ipw61ch(Object parent,Object context):base(parent,context){
      if(parent is ipw61cc){
        owner=((ipw61cc)parent);
      }
      this.d7(ipw61bp.k);
      try{
        this.bi(5000);
        this.dv(25);
      }
      catch(ipw61bn){
      }
      this.ResetHeaders();
    }
    /// <summary>
    /// Named settings: when setting.b() is true the current value is returned as text, otherwise
    /// the value is stored and ipw61bp.d is returned. Names not matched here fall through to the
    /// base class.
    /// </summary>
    protected internal override ipw61s c9(ipw61en setting){
      if(setting.a(ipw61s.e("KeepQueue"))){
        if(setting.b()){
          return ipw61s.e(ipw61s.c(ipw61bp.d)+keepQueue);
        }
        keepQueue=setting.e();
      }
      else if(setting.a(ipw61s.e("OtherHeaders"))){
        if(setting.b()){
          return em();
        }
        av(setting.g());
      }
      else if(setting.a(ipw61s.e("MaxHeaderLength"))){
        if(setting.b()){
          return ipw61s.e(ipw61s.c(ipw61bp.d)+e3());
        }
        c6(setting.c());
      }
      else if(setting.a(ipw61s.e("Hello"))){
        if(setting.b()){
          return ipw61s.l(ipw61bp.d,fb());
        }
        ay(setting.d());
      }
      else if(setting.a(ipw61s.e("ReturnPath"))){
        if(setting.b()){
          return returnPath;
        }
        returnPath=setting.d();
      }
      else{
        return base.c9(setting);
      }
      return ipw61bp.d;
    }
    private ipw61s heloName=ipw61s.e("");
    private ipw61s pendingCommand=ipw61s.e("");
    private ipw61s user=ipw61s.e("");
    private ipw61s password=ipw61s.e("");
    /// <summary>
    /// Each of these public methods runs one DoAction code through cv: 1 connects and logs in, 2
    /// disconnects, 0 calls cy(), 4 resets the fields, 5 and 6 send EXPN and VRFY, and 3, 7, 8 and
    /// 9 send with MAIL, SAML, SOML and SEND.
    /// </summary>
    public void eq(){
      this.cv(1);
    }
    public void e2(){
      this.cv(2);
    }
    /// <summary>
    /// The address becomes the To field, so both the EXPN command and any later message use it.
    /// </summary>
    public void aq(ipw61s address){
      this.at(address);
      this.cv(5);
    }
    public void ed(){
      this.cv(0);
    }
    /// <summary>
    /// Sends every file the ipw61a4 filter picks from the folder over one connection. An empty
    /// listing returns without connecting; otherwise Disconnect runs in finally, and an exception
    /// from one file stops the files after it.
    /// </summary>
    public void aw(ipw61s directory){
      ipw61g.d(base.s);
      try{
        ipw61t folder=new ipw61t(ipw61s.c(directory));
        directory=ipw61s.e(folder.h());
        if(folder.i()){
          ipw61s[] files=folder.m(new ipw61a4());
          if(files.Length==0){
            return ;
          }
          try{
            ConnectAndLogin();
            for(int index=0; index < files.Length; index++)SendQueuedFile(directory,files[index]);
          }
          catch(ipw61bn error){
            throw error;
          }
          finally {
            Disconnect();
          }
        }
      }
      finally {
        ipw61g.c(base.s);
      }
    }
    /// <summary>
    /// When true, sent queue files are renamed to .sent instead of being deleted.
    /// </summary>
    private bool keepQueue=false;
    /// <summary>
    /// Replays one queue file. The file is first renamed to base.sending, its leading lines are
    /// sent as commands up to the DATA line, the rest is streamed as raw data, and the reply is
    /// then read by am(null). Example: base name q1 gives q1.sending, then q1.sent or deletion on
    /// success, or q1.failed when anything before sent=true threw.
    /// </summary>
    private void SendQueuedFile(ipw61s directory,ipw61s fileName){
      ipw61g.d(base.s);
      try{
        e6();
        ipw61t file=null;
        ipw61k reader=null;
        // Adds the separator from ipw61t.d() when the directory does not already end with it.
        if(!directory.f(ipw61t.d()))directory=ipw61s.l(directory,ipw61s.e(ipw61t.d()));
        ipw61s path=ipw61s.l(directory,fileName);
        // baseName is the full path cut before the dot found by h, so the status suffixes replace
        // the extension.
        ipw61s baseName=ipw61s.e(path.d(0,path.h(".")));
        bool sent=false;
        try{
          file=new ipw61t(ipw61s.c(path));
          
          if(!file.n(new ipw61t(ipw61s.c(ipw61s.l(baseName,ipw61s.e(".sending"))))))throw new ipw61e5(306,ipw61s.l(ipw61s.l(ipw61s.e("Could not create file \""),baseName),ipw61s.e(".sending\".")));
          file=new ipw61t(ipw61s.c(ipw61s.l(baseName,ipw61s.e(".sending"))));
          reader=new ipw61k(ipw61s.e(file.h()),ipw61s.e("r"));
          // RSET clears any envelope the server may still hold before the stored one is replayed.
          am(ipw61s.e("RSET"));
          // An empty line also ends this loop, so a file without a DATA line goes straight to the
          // raw copy.
          ipw61s line=ipw61s.e("");while((line=ipw61s.e(reader.c())).s() > 0){
            am(line);
            if(line.g("DATA"))break;
          }
          // Chunks are g1() bytes long; r() before and s() after the copy are the same owner calls
          // SendMessage makes around the body.
          byte[] buffer=new byte[g1()];
          int count=0;
          r();
          while((count=reader.b9(buffer,0,buffer.Length)) > 0){
            io(buffer,0,count,2);
          }
          s();
          // With a null command, ji skips logging and checks the reply that follows the replayed
          // data.
          am(null);
          sent=true;
        }
        catch(System.IO.IOException){
          throw new ipw61e5(305,ipw61s.e("Could not read file."));
        }
        finally {
          // Close errors are ignored so that the rename or delete below always runs.
          try{
            if(reader != null)reader.b();
          }
          catch(System.IO.IOException){
          }
          if(sent){
            if(keepQueue){
              if(!file.n(new ipw61t(ipw61s.c(ipw61s.l(baseName,ipw61s.e(".sent")))))){
                throw new ipw61e5(306,ipw61s.l(ipw61s.l(ipw61s.e("Could not create file \""),baseName),ipw61s.e(".sent\".")));
              }
            }
            else if(!file.g()){
              throw new ipw61e5(304,ipw61s.l(ipw61s.l(ipw61s.e("Could not delete file \""),baseName),ipw61s.e(".sending\".")));
            }
          }
          else if(!file.n(new ipw61t(ipw61s.c(ipw61s.l(baseName,ipw61s.e(".failed")))))){
            throw new ipw61e5(306,ipw61s.l(ipw61s.l(ipw61s.e("Could not create file \""),baseName),ipw61s.e(".failed\".")));
          }
        }//finally
      }
      finally {
        ipw61g.c(base.s);
      }
    }
    /// <summary>
    /// Writes the current message into a new file from ipw61t.c instead of sending it: with
    /// queueWriter open, action 3 skips connecting and SendMessage sends every command to the file.
    /// The file is then renamed to base.queued, and while that rename fails, up to 10000 more names
    /// base_0, base_1 and so on are tried.
    /// </summary>
    public ipw61s ah(ipw61s queueDirectory){
      ipw61g.d(base.s);
      try{
        ipw61t file=null;
        file=ipw61t.c(ipw61s.c(queueDirectory));
        ipw61s filePath=ipw61s.e(file.h());
        try{
          OpenQueueFile(filePath);
          p();
        }
        finally {
          // CloseQueueFile runs even on failure, so queueWriter is null again and later sends go
          // to the server.
          CloseQueueFile();
        }
        ipw61s baseName=ipw61s.e(filePath.d(0,filePath.h(".")));
        int attempt=0;
        while(!file.n(new ipw61t(ipw61s.c(ipw61s.l(baseName,ipw61s.e(".queued")))))&&attempt < 10000){
          baseName=ipw61s.e(filePath.d(0,filePath.h("."))+"_"+(attempt++));
        }
        return ipw61s.e(file.h());
      }
      finally {
        ipw61g.c(base.s);
      }
    }
    public void en(){
      this.cv(4);
    }
    public virtual void p(){
      this.cv(3);
    }
    public void fd(){
      this.cv(7);
    }
    public void fa(){
      this.cv(9);
    }
    public void e5(){
      this.cv(8);
    }
    public void ar(ipw61s address){
      this.at(address);
      this.cv(6);
    }
    /// <summary>
    /// Non-null only between OpenQueueFile and CloseQueueFile; while it is set, commands are
    /// written to this file instead of the connection.
    /// </summary>
    ipw61u queueWriter=null;
    /// <summary>
    /// Sends one command and waits for a successful reply; with null, only a reply is awaited,
    /// which is how the greeting and end-of-data replies are read.
    /// </summary>
    internal void am(ipw61s command){
      ji(command,null);
    }
    /// <summary>
    /// Logs the command via q(0,...), then either appends it plus ipw61bp.g to writer, turning IO
    /// errors into 304, or sends it with ht and checks the replies in base.f. On each pass, an
    /// empty reply or a first digit other than 1, 2 or 3 throws 161 with the reply text; 3 ends the
    /// wait; 1 keeps waiting; 2 ends unless the fourth character is '-'. Example: 250-SIZE
    /// continues, 250 OK returns, 354 returns, and 550 throws.
    /// </summary>
    internal void ji(ipw61s command,ipw61u writer){
      if(command != null){
        q(0,command);
      }
      if(writer != null){
        try{
          writer.l(ipw61b2.t(ipw61s.l(command,ipw61bp.g)));
        }
        catch(System.IO.IOException ex){
          throw new ipw61e5(304,ipw61s.e(ex.Message));
        }
      }
      else{
        ht(command,ipw61bp.g);
        bool failed=false;
        while(true){
          q(1,base.f);
          int length=base.f.s();
          if(length > 0){
            char code=base.f.p(0);
            if(code == '2'){
              bool moreLines=false;
              if(length > 3){
                // During EXPN (action 5), the text of each 2xx line from index 4 goes to the owner
                // through ae.
                if(currentAction == 5)ae(ipw61s.e(base.f.o(4)));
                moreLines=base.f.p(3) == '-';
              }
              if(!moreLines)break;
            }
            else if(code == '3'){
              break;
            }
            else if(code != '1'){
              failed=true;
            }
          }
          else{
            failed=true;
          }
          if(failed)throw new ipw61bn(161,ipw61s.l(ipw61s.l(ipw61s.e("SMTP protocol error. "),base.f),ipw61s.e(".")));
          // bj() runs before the next pass reads base.f again.
          bj();
        }
      }
    }
    private ipw61s ExtractAddress(ipw61s address){
      int start=address.x('<')+1;
      int end=address.x('>');
      if(end == -1){
        end=address.s();
      }
      if(end - start > 256){
        end=start+256;
      }
      ipw61s result=ipw61s.e(address.d(start,end));
      return result;
    }
    /// <summary>
    /// Builds the header block. If otherHeaders begins with ipw61bp.g, everything after its first
    /// two characters is returned alone and no header is generated. Otherwise the fields go in a
    /// fixed order, skipping empty ones, each folded by base.q.ar or base.q.@as at maxHeaderLength,
    /// with otherHeaders last.
    /// </summary>
    public ipw61s ew(){
      j2cs.ipw61r headers;
      int index;
      ipw61s result;
      if(otherHeaders.k(ipw61s.c(ipw61bp.g))){
        result=ipw61s.e(otherHeaders.o(2));
      }
      else {
        headers=new j2cs.ipw61r();
        if(to.s() > 0){
          headers.i(ipw61s.c(ipw61s.l(base.q.ar(ipw61s.l(ipw61s.e("To: "),to),maxHeaderLength),ipw61bp.g)));
        }
        if(from.s() > 0){
          headers.i(ipw61s.c(ipw61s.l(base.q.ar(ipw61s.l(ipw61s.e("From: "),from),maxHeaderLength),ipw61bp.g)));
        }
        if(base.q.ai().s() > 0){
          // Adds text/plain with the base.q.ai() charset unless the index check on content-type:
          // within otherHeaders rules it out.
          index=otherHeaders.t().IndexOf("content-type:");if(index == -1||index > 0&&otherHeaders.m(ipw61s.c(ipw61bp.g),index)+2 != index){
            headers.i(ipw61s.c(ipw61s.l(base.q.@as(ipw61s.l(ipw61s.e("Content-Type: text/plain; charset="),base.q.ai()),maxHeaderLength),ipw61bp.g)));
          }
        }
        if(subject.s() > 0){
          headers.i(ipw61s.c(ipw61s.l(base.q.ar(ipw61s.l(ipw61s.e("Subject: "),subject),maxHeaderLength),ipw61bp.g)));
        }
        if(replyTo.s() > 0){
          headers.i(ipw61s.c(ipw61s.l(base.q.ar(ipw61s.l(ipw61s.e("Reply-To: "),replyTo),maxHeaderLength),ipw61bp.g)));
        }
        
        // Date and Message-Id are always written; e1 and el strip a leading '*' from their values.
        headers.i(ipw61s.c(ipw61s.l(base.q.@as(ipw61s.l(ipw61s.e("Date: "),e1()),maxHeaderLength),ipw61bp.g)));
        headers.i(ipw61s.c(ipw61s.l(base.q.@as(ipw61s.l(ipw61s.l(ipw61s.e("Message-Id: <"),el()),ipw61s.e(">")),maxHeaderLength),ipw61bp.g)));
        if(cc.s() > 0){
          headers.i(ipw61s.c(ipw61s.l(base.q.ar(ipw61s.l(ipw61s.e("Cc: "),cc),maxHeaderLength),ipw61bp.g)));
        }
        if(returnReceiptTo.s() > 0){
          headers.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Return-Receipt-To: "),returnReceiptTo),ipw61bp.g)));
        }
        if(deliveryNotificationTo.s() > 0){
          headers.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("Disposition-Notification-To: "),deliveryNotificationTo),ipw61bp.g)));
        }
        // Codes 1 to 3 map to the header texts below, and 0 or any other value writes no header;
        // importance and sensitivity follow the same rule.
        switch(priority){
          case 1:
            headers.i(ipw61s.c(ipw61s.l(ipw61s.e("Priority: Normal"),ipw61bp.g)));
            break;
          case 2:
            headers.i(ipw61s.c(ipw61s.l(ipw61s.e("Priority: Urgent"),ipw61bp.g)));
            break;
          case 3:
            headers.i(ipw61s.c(ipw61s.l(ipw61s.e("Priority: Non-Urgent"),ipw61bp.g)));
            break;
          default:
            break;
        }
        switch(importance){
          case 1:
            headers.i(ipw61s.c(ipw61s.l(ipw61s.e("Importance: High"),ipw61bp.g)));
            break;
          case 2:
            headers.i(ipw61s.c(ipw61s.l(ipw61s.e("Importance: Normal"),ipw61bp.g)));
            break;
          case 3:
            headers.i(ipw61s.c(ipw61s.l(ipw61s.e("Importance: Low"),ipw61bp.g)));
            break;
          default:
            break;
        }
        
        switch(sensitivity){
          case 1:
            headers.i(ipw61s.c(ipw61s.l(ipw61s.e("Sensitivity: Personal"),ipw61bp.g)));
            break;
          case 2:
            headers.i(ipw61s.c(ipw61s.l(ipw61s.e("Sensitivity: Private"),ipw61bp.g)));
            break;
          case 3:
            headers.i(ipw61s.c(ipw61s.l(ipw61s.e("Sensitivity: Company-Confidential"),ipw61bp.g)));
            break;
          default:
            break;
        }
        
        if(otherHeaders.s() > 0){
          headers.i(ipw61s.c(otherHeaders));
        }
        result=headers.g();
      }
      return result;
    }
    /// <summary>
    /// Needs a non-empty From and To, else it throws 164 or 165. RSET is sent only on a live
    /// connection. Each address ipw61dp yields from To, Cc and Bcc gets its own RCPT TO. A Bcc
    /// address the server rejects is skipped, while a rejected To or Cc address aborts the message.
    /// </summary>
    private void SendMessage(ipw61s command){
      if(from.s() == 0){
        throw new ipw61e6(164);
      }
      if(to.s() == 0){
        throw new ipw61e6(165);
      }
      if(queueWriter == null){
        am(ipw61s.e("RSET"));
      }
      ji(ipw61s.l(ipw61s.l(ipw61s.l(command,ipw61s.e(" FROM: <")),ExtractAddress(returnPath.s() > 0 ? returnPath : from)),ipw61s.e(">")),queueWriter);
      ipw61f recipients=new ipw61dp(to);while(recipients.a5()){
        ji(ipw61s.e("RCPT TO: <"+recipients.a4()+">"),queueWriter);
      }
      recipients=new ipw61dp(cc);while(recipients.a5()){
        ji(ipw61s.e("RCPT TO: <"+recipients.a4()+">"),queueWriter);
      }
      recipients=new ipw61dp(bcc);while(recipients.a5()){
        try{
          ji(ipw61s.e("RCPT TO: <"+recipients.a4()+">"),queueWriter);
        }
        catch(ipw61bn){
        }
      }
      ji(ipw61s.e("DATA"),queueWriter);
      jk(ipw61s.l(ew(),ipw61bp.g),queueWriter);
      // Set back to '*' once the headers are built, so explicit Date or Message-Id values are not
      // carried into the next message.
      messageDate.c(ipw61s.e("*"));
      messageId.a(ipw61s.e("*"));
      byte[] text=e8();
      if(text.Length > 0){
        // op is zeroed before each part is streamed; the body goes through an ipw61j encoder, and
        // any base.h part follows it.
        op=0L;
        this.r();
        ipw61j encoder=new ipw61j().r(text);
        jj(ipw61b2.d(encoder).ab(),2,queueWriter);
        this.s();
      }
      if(base.h.s() > 0){
        op=0L;
        this.r();
        this.jg(ipw61bw.d,2,queueWriter);
        this.s();
      }
      // A terminator and a lone '.' line end the DATA section, and ji checks the server's reply to
      // the '.'.
      jk(ipw61bp.g,queueWriter);
      ji(ipw61s.e("."),queueWriter);
    }
    /// <summary>
    /// Maps action codes 3, 7, 8 and 9 to MAIL, SAML, SOML and SEND; other codes send nothing.
    /// </summary>
    private void SendByAction(int action){
      switch(action){
        case 8:
          SendMessage(ipw61s.e("SOML"));
          break;
        case 7:
          SendMessage(ipw61s.e("SAML"));
          break;
        case 9:
          SendMessage(ipw61s.e("SEND"));
          break;
        case 3:
          SendMessage(ipw61s.e("MAIL"));
          break;
        
      }
    }
    private void Expand(){
      am(base.q.ar(ipw61s.l(ipw61s.e("EXPN "),to),maxHeaderLength));
    }
    /// <summary>
    /// The server's reply line replaces the To field, so after VRFY the To value holds that reply.
    /// </summary>
    private void Verify(){
      am(base.q.ar(ipw61s.l(ipw61s.e("VRFY "),to),maxHeaderLength));
      to=base.f;
    }
    /// <summary>
    /// Clears every message field, including returnPath, base.h and the cached encoded text, and
    /// resets Date to '*' and the three flag codes to 0.
    /// </summary>
    private void ResetHeaders(){
      from=to=cc=bcc=replyTo=subject=otherHeaders=messageText=base.h=deliveryNotificationTo=returnReceiptTo=returnPath=ipw61bp.d;
      encodedText=null;
      messageDate.c(ipw61s.e("*"));
      sensitivity=importance=priority=0;
    }
    /// <summary>
    /// Does nothing when f5() already reports a connection. The hello name defaults to the local
    /// host name. After gm(), am(null) reads the greeting. EHLO is tried when allowExtensions is
    /// true, and HELO is used if it is false or EHLO gets an error reply. Any ipw61bn during this
    /// exchange disconnects before it is rethrown.
    /// </summary>
    private void ConnectAndLogin(){
      if(!this.f5()){
        ipw61s hello=heloName;if(heloName.s() == 0){
          try{
            hello=ipw61s.e(System.Net.Dns.GetHostName());
          }
          catch(nsoftware.core.j2cs.ipw61b error){
            throw new ipw61bn((System.Exception)error);
          }
        }
        q(2,ipw61s.e("Connecting to mail server."));
        connectFlag=false;
        this.gm();
        try{
          am(null);
          bool useHelo=true;
          if(allowExtensions){
            try{
              am(ipw61s.l(ipw61s.e("EHLO "),hello));
              useHelo=false;
            }
            catch(ipw61bn){
            }
          }
          if(useHelo)am(ipw61s.l(ipw61s.e("HELO "),hello));
          ipw61c3 encoder=new ipw61c3(null,base.s);
          encoder.k=1;
          // base.k picks the login. With 0, AUTH LOGIN is sent only when both user and password
          // are set, each as its own encoded line. With 1, AUTH CRAM-MD5 is sent and answered with
          // jh applied to the challenge. Other values skip login.
          switch(base.k){
            case 0:
              if(user.s() > 0&&password.s() > 0){
                am(ipw61s.e("AUTH LOGIN"));
                encoder.dy(ipw61b2.t(user));
                encoder.cx(4);
                am(ipw61b2.g(encoder.ed()));
                encoder.dy(ipw61b2.t(password));
                encoder.cx(4);
                am(ipw61b2.g(encoder.ed()));
              }
              break;
            case 1:
              am(ipw61s.e("AUTH CRAM-MD5"));
              // The challenge is the reply text after its first space.
              ipw61s challenge=ipw61s.e(base.f.o(base.f.j(" ")+1));
              ipw61s reply=new ipw61s(this.jh(ipw61b2.t(challenge),user,password));
              am(reply);
              break;
            default:
              break;
          }
        }
        catch(ipw61bn error){
          Disconnect();
          throw error;
        }
      }
    }
    /// <summary>
    /// Sends QUIT and then ch(false) only when connected, swallowing errors from both so that it
    /// can run from finally blocks without hiding an earlier error.
    /// </summary>
    private void Disconnect(){
      if(this.f5()){
        try{
          q(2,ipw61s.e("Forcing disconnection from SMTP server."));
          am(ipw61s.e("QUIT"));
        }
        catch(System.Exception){
        }
        try{
          ch(false);
        }
        catch(System.Exception){
        }
      }
    }
    public bool eh(){
      bool idle=currentAction == 0;
      return idle;
    }
    public void cv(int action){
      DoAction(action);
    }
    /// <summary>
    /// Action 0 calls cy() at once, without the busy check. Other codes fail with 166 while an
    /// action is running; otherwise e6() runs and currentAction is set between ipw61g.d and
    /// ipw61g.c on base.s. Errors are handed to n. If ((ipw61b6)this).a is then set, it is thrown,
    /// after iz(false,true) when its code is 201. In every case currentAction returns to 0 and f8()
    /// runs.
    /// </summary>
    private void DoAction(int action){
      if(action == 0){
        this.cy();
        return ;
      }
      ipw61g.d(base.s);try{
        if(currentAction != 0)throw new ipw61e6(166);
        this.e6();
        currentAction=action;
      }
      finally {
        ipw61g.c(base.s);
      }
      // Disconnect runs afterwards unless the link was already open or the action is a plain
      // connect.
      bool keepConnected=f5() || action == 1;
      try{
        switch(action){
          case 3:
          case 7:
          case 8:
          case 9:
            // While queueWriter is open, ah is writing a queue file, so no connection is made.
            if(queueWriter == null)ConnectAndLogin();SendByAction(action);break;
          case 1:
            ConnectAndLogin();break;
          case 2:
            Disconnect();break;
          case 4:
            ResetHeaders();break;
          case 5:
            ConnectAndLogin();Expand();break;
          case 6:
            ConnectAndLogin();Verify();break;
          case 10:
            // Used by al: connects, then sends the stored command only when it is non-empty.
            ConnectAndLogin();if(pendingCommand.s() > 0){
              am(pendingCommand);
            }
            break;
          default:
            break;
        }
      }
      catch(ipw61bn error){
        n(error);
      }
      finally {
        if(!keepConnected)Disconnect();ipw61g.d(base.s);try{
          try{
            if((object)((ipw61b6)this).a != null){
              if(((ipw61b6)this).a.b() == 201){
                try{
                  iz(false,true);
                }
                catch(ipw61bn){
                }
              }
              throw ((ipw61b6)this).a;
            }
          }
          finally {
            currentAction=0;f8();
          }
        }
        finally {
          ipw61g.c(base.s);
        }
      }
    }
    public void @as(ipw61s value){
      user=value != null ? value : ipw61bp.d;
    }
    public ipw61s e0(){
      ipw61s result=user;
      return result;
    }
    public void au(ipw61s value){
      password=value != null ? value : ipw61bp.d;
    }
    public ipw61s ep(){
      ipw61s result=password;
      return result;
    }
    public ipw61s e7(){
      ipw61s result=this.f6();
      return result;
    }
    public void ag(ipw61s value){
      try{
        this.bq(value);
      }
      catch(ipw61bn error){
        throw error;
      }
    }
    public int er(){
      int result=this.f7();
      return result;
    }
    public void c8(int value){
      this.dv(value);
    }
    private ipw61aa messageId=new ipw61aa();
    public ipw61s es(){
      ipw61s result=from;
      return result;
    }
    public void af(ipw61s value){
      from=value != null ? value : ipw61bp.d;
    }
    public ipw61s ev(){
      ipw61s result=to;
      return result;
    }
    public void at(ipw61s value){
      to=value != null ? value : ipw61bp.d;
    }
    public ipw61s ek(){
      ipw61s result=cc;
      return result;
    }
    public void ax(ipw61s value){
      cc=value != null ? value : ipw61bp.d;
    }
    public ipw61s fc(){
      ipw61s result=bcc;
      return result;
    }
    public void ap(ipw61s value){
      bcc=value != null ? value : ipw61bp.d;
    }
    public ipw61s ez(){
      ipw61s result=replyTo;
      return result;
    }
    public void ai(ipw61s value){
      replyTo=value != null ? value : ipw61bp.d;
    }
    public ipw61s e1(){
      ipw61s date=messageDate.d();
      ipw61s result;
      if(date.k("*")){
        result=ipw61s.e(date.o(1));
      }
      else {
        result=date;
      }
      return result;
    }
    public void ao(ipw61s value){
      messageDate.c(value);
    }
    public ipw61s ey(){
      ipw61s result=base.q.ar(subject,maxHeaderLength);
      return result;
    }
    public void aj(ipw61s value){
      subject=value != null ? value : ipw61bp.d;
    }
    public ipw61s ec(){
      ipw61s result=em();
      return result;
    }
    public void q(ipw61s value){
      av(value);
    }
    protected internal ipw61s em(){
      ipw61s result=otherHeaders;
      return result;
    }
    protected internal void av(ipw61s value){
      otherHeaders=ipw61bw.o(value);
    }
    byte[] encodedText=null;
    /// <summary>
    /// Encodes messageText once through base.q.z and caches the bytes, and p(value) clears the
    /// cache. An encoding error leaves ipw61bp.b as the cached text.
    /// </summary>
    internal byte[] e8(){
      if(encodedText == null){
        try{
          encodedText=base.q.z(messageText);
        }
        catch(ipw61bn){
          encodedText=ipw61bp.b;
        }
      }
      byte[] result=encodedText;
      return result;
    }
    public ipw61s eb(){
      ipw61s result=ipw61b2.g(e8());
      return result;
    }
    public void p(ipw61s value){
      messageText=value != null ? value : ipw61bp.d;
      encodedText=null;
    }
    public ipw61s fb(){
      ipw61s result=heloName;
      return result;
    }
    public void ay(ipw61s value){
      heloName=value != null ? value : ipw61bp.d;
    }
    int maxHeaderLength=72;
    public int e3(){
      int result=maxHeaderLength;
      return result;
    }
    public void c6(int value){
      // Negative values are stored as 0.
      maxHeaderLength=value > 0 ? value : 0;
    }
    public void al(ipw61s command){
      pendingCommand=command != null ? command : ipw61bp.d;
      DoAction(10);
    }
    bool allowExtensions=true;
    public bool ex(){
      bool result=allowExtensions;
      return result;
    }
    public void cf(bool value){
      allowExtensions=value;
    }
    /// <summary>
    /// Any open queue file is closed first, and IO errors opening the new one become 303.
    /// </summary>
    private void OpenQueueFile(ipw61s path){
      ipw61g.d(base.s);
      try{
        try{
          CloseQueueFile();
          queueWriter=new ipw61u(ipw61s.c(path));
        }
        catch(System.IO.IOException ex){
          throw new ipw61e5(303,ipw61s.e(ex.Message));
        }
      }
      finally {
        ipw61g.c(base.s);
      }
    }
    /// <summary>
    /// Errors from w() are ignored, and queueWriter becomes null in any case.
    /// </summary>
    private void CloseQueueFile(){
      ipw61g.d(base.s);
      try{
        if(queueWriter != null){
          try{
            try{
              queueWriter.w();
            }
            catch(System.IO.IOException){
            }
          }
          finally {
            queueWriter=null;
          }
        }
      }
      finally {
        ipw61g.c(base.s);
      }
    }
    int priority=0;
    public void c5(int value){
      priority=value;
    }
    public int eu(){
      int result=priority;
      return result;
    }
    int sensitivity=0;
    public void c4(int value){
      sensitivity=value;
    }
    public int e4(){
      int result=sensitivity;
      return result;
    }
    ipw61s returnReceiptTo=ipw61bp.d;
    public ipw61s eo(){
      ipw61s result=returnReceiptTo;
      return result;
    }
    /// <summary>
    /// Stored through ipw61b2.x, unlike the other address setters, which only map null to
    /// ipw61bp.d.
    /// </summary>
    public void an(ipw61s value){
      returnReceiptTo=ipw61b2.x(value);
    }
    int importance=0;
    public int et(){
      int result=importance;
      return result;
    }
    public void c7(int value){
      importance=value;
    }
    /// <summary>
    /// messageId.b gets the From value, and a leading '*' is removed from the result, as e1 does
    /// for the date.
    /// </summary>
    public ipw61s el(){
      ipw61s id=messageId.b(from);
      ipw61s result;
      if(id.k("*")){
        result=ipw61s.e(id.o(1));
      }
      else {
        result=id;
      }
      return result;
    }
    public void az(ipw61s value){
      messageId.a(value);
    }
    ipw61s deliveryNotificationTo=ipw61bp.d;
    public ipw61s e9(){
      ipw61s result=deliveryNotificationTo;
      return result;
    }
    public void ak(ipw61s value){
      deliveryNotificationTo=ipw61b2.x(value);
    }
    /// <summary>
    /// Forwards the name, code and text to owner; extra is not passed on.
    /// </summary>
    public override void db(ipw61s name,int code,ipw61s text,ipw61s extra){
      if(owner != null){
        owner.an(name,code,text);
      }
    }
    public override void dc(int code,ipw61s description){
      if(code == 0){
        q(2,ipw61s.e("Connected."));
      }
      else{
        de(new ipw61e6(162));
      }
    }
    /// <summary>
    /// Reports only when ((ipw61b6)this).f is set, and a non-zero code is passed on as error 162.
    /// </summary>
    public override void dd(int code,ipw61s description){
      if((object)((ipw61b6)this).f != null){
        if(code == 0){
          q(2,ipw61s.e("Disconnected."));
        }
        else{
          de(new ipw61e6(162));
        }
      }
    }
    /// <summary>
    /// These event methods forward to owner only when owner exists and ((ipw61b6)this).a is null,
    /// so no events follow once that field holds an error.
    /// </summary>
    public virtual void q(int direction,ipw61s message){
      ipw61g.d(base.s);
      try{
        if((object)((ipw61b6)this).a == null && owner != null){
          owner.ao(direction,message);
        }
      }
      finally {
        ipw61g.c(base.s);
      }
    }
    public virtual void ae(ipw61s line){
      ipw61g.d(base.s);
      try{
        if((object)((ipw61b6)this).a == null && owner != null){
          owner.an(line);
        }
      }
      finally {
        ipw61g.c(base.s);
      }
    }
    public virtual void r(){
      ipw61g.d(base.s);
      try{
        if((object)((ipw61b6)this).a == null && owner != null){
          owner.ao();
        }
      }
      finally {
        ipw61g.c(base.s);
      }
    }
    public override void cx(long bytesTransferred,byte[] data){
      if((object)((ipw61b6)this).a == null && owner != null){
        owner.an(bytesTransferred);
      }
    }
    public virtual void s(){
      ipw61g.d(base.s);
      try{
        if((object)((ipw61b6)this).a == null && owner != null){
          owner.an();
        }
      }
      finally {
        ipw61g.c(base.s);
      }
    }
    /// <summary>
    /// Forwards error.b() and error.da() to owner.
    /// </summary>
    public override void de(ipw61bn error){
      if(owner != null){
        owner.an(error.b(),error.da());
      }
    }
  }//end of class
}//end of namespace
