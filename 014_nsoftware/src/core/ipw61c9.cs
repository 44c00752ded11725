/*
 * Implements an LDAP client on top of ipw61bw. Public setters fill the request state: DN,
 * password, attribute rows, search options and controls. Operation methods then call c5 with an
 * operation code, and LdapExecLocal checks, locks and dispatches it. InternalExecute BER-encodes
 * the request under the next messageId, appends paging, sort and request controls, and passes the
 * bytes to d3; when base.e is nonzero it waits through hc() until the ipw61b7 tracker is marked
 * done. Incoming bytes reach cz, which splits whole messages out of receiveBuffer, updates the
 * result fields and attribute rows, and raises events forwarded to ap. Search entries are stored
 * as type/value/mod-op rows of the same shape ReqEntryBER reads back for add and modify.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core{
internal class ipw61c9 : ipw61bw
{
  /// <summary>
  /// Sent as the first field of every bind request built by InternalExecute.
  /// </summary>
  private int protocolVersion=2;
  /// <summary>
  /// Zero means idle. LdapExecLocal sets it under the ipw61g lock and resets it to zero in its
  /// finally block, and eb reports idle from it.
  /// </summary>
  private int currentOperation=0;
  private int abandonMessageId=0;
  /// <summary>
  /// Id for the next request. InternalExecute post-increments it, so with the default the first
  /// request carries 1 and the field then holds 2.
  /// </summary>
  private int messageId=1;
  /// <summary>
  /// Rows i &lt; attributeCount form parallel lists: attributeModOps[i], attributeTypes[i],
  /// attributeValues[i]. An empty type marks a further value of the preceding attribute, so
  /// ("cn",a), ("",b), ("mail",c) means cn={a,b}, mail={c}.
  /// </summary>
  private int attributeCount=0;
  private ipw61o attributeModOps=new ipw61o();
  private ipw61o attributeTypes=new ipw61o();
  private ipw61o attributeValues=new ipw61o();
  private ipw61s dn=ipw61s.e("");
  private bool deleteOldRdn=true;
  private ipw61s newRdn=ipw61s.e("");
  private ipw61s password=ipw61s.e("");
  private int resultCode=0;
  private ipw61s resultDescription=ipw61s.e("");
  private ipw61s resultDN=ipw61s.e("");
  private int searchDerefAliases=0;
  private ipw61s searchFilter=ipw61s.e("");
  private bool searchReturnValues=true;
  private int searchScope=2;
  private int searchSizeLimit=0;
  private int searchTimeLimit=0;
  /// <summary>
  /// Holds bytes across cz calls until a whole message is available.
  /// </summary>
  private ipw61d9 receiveBuffer=new ipw61d9(ipw61bp.b);
  /// <summary>
  /// Referral URLs collected from result responses, cleared after each final response and read
  /// through the ResultReferences setting.
  /// </summary>
  internal ipw61o ab=new ipw61o();
  internal ipw61s ac=ipw61bp.d;
  /// <summary>
  /// Encoded sort control built by o; left empty when no sort text is set.
  /// </summary>
  internal ipw61d9 ad=new ipw61d9();
  /// <summary>
  /// Page size for searches; zero leaves the paging control ag empty.
  /// </summary>
  internal int ae=0;
  /// <summary>
  /// Paging cookie returned by the server and sent back in the next paging control.
  /// </summary>
  internal byte[] af=ipw61bp.b;
  internal ipw61d9 ag=new ipw61d9();
  /// <summary>
  /// Extended request name and value; type 120 responses overwrite both with the response name and
  /// value.
  /// </summary>
  internal byte[] ah=ipw61bp.b;
  internal byte[] ai=ipw61bp.b;
  private bool ignoreUnidentifiedPackets=false;
  private ipw61o responseControlOids=new ipw61o();
  private ipw61o responseControlValues=new ipw61o();
  private ipw61o requestControlOids=new ipw61o();
  private ipw61o requestControlValues=new ipw61o();
  private bool includeSearchReferences=false;
  internal ipw61a5 ap;

  /// <summary>
  /// ap is set only when the container is an ipw61a5, so every event forwarder below is a no-op
  /// otherwise. The default port is 636 for an ipw61bs container and 389 otherwise (the standard
  /// LDAPS and LDAP ports), and an ipw61bn from dv is ignored.
  /// </summary>
  public ipw61c9(
    Object container_,
    Object creator_) : base(container_, creator_)
  {
    if (container_ is ipw61a5) {
      ap = (ipw61a5)container_;

    }
    try { dv((container_ is ipw61bs ? 636 : 389)); }
    catch (ipw61bn ) { }
  }

  /// <summary>
  /// Stores the target id first because operation 9 encodes abandonMessageId as its whole request
  /// body.
  /// </summary>
  public void c6(int c6_param_messageId){
    abandonMessageId=c6_param_messageId;
    c5(9);
  }

  /// <summary>
  /// Operation 0 takes the early path in LdapExecLocal, straight to cy(), without the lock or the
  /// busy check.
  /// </summary>
  public void ep()  {
    c5(0);
  }

  public void eo()  {
    c5(6);
  }

  public void en()  {
    c5(1);
  }

  public void ef()  {
    c5(8);
  }

  public void ee()  {
    c5(7);
  }

  public void ec()  {
    c5(4);
  }

  /// <summary>
  /// Operation 5 also sends dn and deleteOldRdn, so both must be set before this call.
  /// </summary>
  public void t(ipw61s t_param_newRdn) {
    
    newRdn=t_param_newRdn;
    c5(5);
  }
  
  /// <summary>
  /// A filter lacking an opening or closing parenthesis is wrapped, so "cn=bob" becomes "(cn=bob)";
  /// "(cn=bob)" is kept as is and null becomes ipw61bp.d.
  /// </summary>
  public void q(ipw61s q_param_filter) {
    
    if (q_param_filter==null) { searchFilter=ipw61bp.d; } else if (!q_param_filter.k("(") || !q_param_filter.f(")")) { searchFilter=ipw61s.l(ipw61s.l(ipw61s.e("("),q_param_filter),ipw61s.e(")")); } else { searchFilter=q_param_filter; }
    c5(3);
  }

  public void el()  {
    c5(2);
  }

  /// <summary>
  /// The name goes through ipw61b2.w and the value is stored unchanged; type 120 responses later
  /// replace both fields.
  /// </summary>
  public void kb(ipw61s kb_param_requestName, byte[] kb_param_requestValue) {
    
    ah=ipw61b2.w(kb_param_requestName);
    ai=kb_param_requestValue;
    c5(10);
  }
  
  public int ez()  {
    int retVal=protocolVersion;
    return retVal;
  }

  public void c3(int c3_param_Value) {
    
    protocolVersion=c3_param_Value;
  }

  /// <summary>
  /// Each named setting is written when argument_.b() is false and read otherwise; unknown names
  /// fall through to base.c9.
  /// </summary>
  protected internal override ipw61s c9(ipw61en argument_)  {
    int refIndex;
    ipw61s retVal;
    if (argument_.a(ipw61s.e("IgnoreUnidentifiedPackets")))
    {
      if (!argument_.b()) {
        
        ignoreUnidentifiedPackets=argument_.e();
        retVal=ipw61bp.d;
      }else {
        retVal=ipw61s.e(""+ipw61s.c(ipw61bp.d)+ignoreUnidentifiedPackets);
      }
    }else 
    if (argument_.a(ipw61s.e("RequestControls")))
    {
      if (!argument_.b()) {
        
        k2(argument_.g(),requestControlOids,requestControlValues);
        retVal=ipw61bp.d;
      }else {
        retVal=k4(requestControlOids,requestControlValues);
      }
    }else 
    if (argument_.a(ipw61s.e("ResponseControls")))
    {
      if (!argument_.b()) {
        
        k2(argument_.g(),responseControlOids,responseControlValues);
        retVal=ipw61bp.d;
      }else {
        retVal=k4(responseControlOids,responseControlValues);
      }
    }else 
    if (argument_.a(ipw61s.e("IncludeSearchReferences")))
    {
      if (!argument_.b()) {
        
        includeSearchReferences=argument_.e();
        retVal=ipw61bp.d;
      }else {
        retVal=ipw61s.e(""+ipw61s.c(ipw61bp.d)+includeSearchReferences);
      }
    }else 
    if (argument_.a(ipw61s.e("ResultReferences")))
    {
      // ResultReferences is read-only: a write is accepted and ignored.
      if (!argument_.b()) {
        retVal=ipw61bp.d;
      }else {
        // Each referral URL is followed by a space, so two URLs u1 and u2 read back as "u1 u2 ".
        j2cs.ipw61r builder_=new j2cs.ipw61r();
        for (refIndex=0; refIndex < ab.g(); refIndex++ ) 
        {
          builder_.j(ab.d(refIndex)).i(" ");
        }
        retVal=builder_.g();
      }
    }else 
    {
      retVal=base.c9(argument_);
    }
    return retVal;
  }

  public void cj(bool do_bind_example) {
    
    // When go() is true after the base call, cz runs with no new bytes so messages already sitting
    // in receiveBuffer get processed.
    base.cj(do_bind_example);
    if (go())
          cz(ipw61bp.b,false);
  }

  /// <summary>
  /// True only while no operation is between LdapExecLocal's busy check and its finally block.
  /// </summary>
  public bool eb() {
    bool retVal=true;
    retVal=currentOperation==0;
  return retVal;
  }

  private void ConnectToServer() {
    gm();
  }

  internal void e6() {
    base.e6();
  }

  public override void a2(int error_) {
    // A zero code is turned into -1 before it reaches the base, so the base never gets zero here.
    if (error_ == 0) { error_ = -1; }
    base.a2(error_);
  }

  public void c5(int operation_) {
    LdapExecLocal(operation_);
  }

  /// <summary>
  /// Runs one operation: a locked busy check and setup, clearing of the result fields, the
  /// operation body, then a locked cleanup that rethrows any pending exception and marks the object
  /// idle.
  /// </summary>
  private void LdapExecLocal(int operation_) {
    if (operation_ == 0) {
      cy();
      return;
    }
    // Each locked region enters ipw61g.d(base.s) inside a try and releases ipw61g.c(base.s) in
    // finally, so the pair stays balanced when an exception escapes.
    ipw61g.d(base.s);try{
      // ipw61cv(334) is thrown while another operation is active.
      if (currentOperation != 0)
        throw new ipw61cv(334);
      e6();
      if (base.e == 0)
        f8();
      // When base.f5() is false, a bind (operation 1) runs first. The nested call resets
      // currentOperation to zero in its own finally, so the assignment that follows is not
      // blocked.
      if (!base.f5() && operation_ != 1 && operation_ != 2)
        LdapExecLocal(1);
      currentOperation = operation_;
    }finally{ipw61g.c(base.s);}
    // Result fields and the paging cookie are cleared so values from the previous operation never
    // leak into this one.
    resultDN = ipw61s.e("");
    resultDescription = ipw61s.e("");
    resultCode = 0;
    af = ipw61bp.b;
    try {
      switch (operation_) {
      case 1:{
        ipw61g.d(base.s);try{
          // go() is captured so the finally can restore it with cj(cur_connected) after the bind
          // forces cj(true).
          bool cur_connected;
          cur_connected = go();
          try {
            if (!base.f5()) {
              ConnectToServer();
            } 
            cj(true);
            LdapInternalExec(operation_);
          }
          finally{
            cj(cur_connected);
          }
        }finally{ipw61g.c(base.s);}
        break;
      }
      case 2:{
        ipw61g.d(base.s);try{
          // Operation 2 is sent only when base.f5() is true; afterwards ch(false) is called.
          if (base.f5()) {
            LdapInternalExec(operation_);
            ch(false);
          }
        }finally{ipw61g.c(base.s);}
        break;
      }
      case 3:
      case 4:
      case 5:
      case 6:
      case 7:
      case 8:
      case 9:
      case 10:
      {
        ipw61g.d(base.s);try{
          LdapInternalExec(operation_);
        }finally{ipw61g.c(base.s);}
        break;
      }
      }
    }
    catch (ipw61bn th_) {
      n(th_);
    }
    finally {
      ipw61g.d(base.s);try{
      try {
        // A pending exception stored in ((ipw61b6)this).a is rethrown here. For code 201,
        // iz(false, true) runs first and its own ipw61bn is ignored.
        if (((ipw61b6)this).a != null) {
          if (((ipw61b6)this).a.b() == 201) {
          try { iz(false, true); }
          catch (ipw61bn ) { }
        }
          throw ((ipw61b6)this).a;
        }
      }
      finally {
        // Reset in the innermost finally, so a failed operation still leaves the object idle.
        currentOperation = 0;
        if (base.e != 0)
          f8();
      }
      }finally{ipw61g.c(base.s);}
    }
  }

  private void LdapInternalExec(int operation_) {
    ((ipw61b6)this).b = (base.e != 0) ? new ipw61b7(messageId) : null;
    InternalExecute(operation_, ((ipw61b6)this).b);
  }

  private void InternalExecute(int operation_, ipw61b7 evx_) {

    // Response controls from the previous operation are dropped before each request.
    responseControlOids.c(0);
    responseControlValues.c(0);
    
    ipw61d9 ber_=new ipw61d9();
    ipw61d9 operation_ber_=new ipw61d9();
    ipw61d9 filter__ber_=new ipw61d9();

    ber_.aj(messageId++);

    switch(operation_)  {

    // Application tag 96 (0x60) wraps version, DN and the password as simple credentials, tagged
    // context 0 (0x80).
    case 1:   {
      operation_ber_.aj(protocolVersion);
      operation_ber_.aw(ipw61b2.r(dn));
      operation_ber_.ab(ipw61b2.r(password),0x80);
      operation_ber_.@as(96);
      break;
    }

    case 2:   {
      // 0x42 is the primitive unbind request and has no body.
      operation_ber_.ah(0x42);
      break;
    }

    // Field order follows the LDAP search request: base DN, scope, alias dereferencing, size
    // limit, time limit, typesOnly (the inverse of searchReturnValues), filter and attribute list.
    case 3:   {
      byte[] filterBytes_;
      ipw61af filter_;
      int attrIndex_;
      operation_ber_.aw(ipw61b2.r(dn));
      operation_ber_.ai(searchScope);
      operation_ber_.ai(searchDerefAliases);
      operation_ber_.aj(searchSizeLimit);
      operation_ber_.aj(searchTimeLimit);
      operation_ber_.ad(!searchReturnValues);
      filterBytes_=ipw61b2.r(searchFilter);
      filter_=new ipw61af(filterBytes_,0);
      operation_ber_.az(filter_.d());
      // The requested attribute list is taken from the first attributeCount rows of
      // attributeTypes.
      for(attrIndex_=0;attrIndex_<attributeCount;attrIndex_++)
        filter__ber_.aw(ipw61b2.r((ipw61s)attributeTypes.b(attrIndex_)));
      filter__ber_.u();
      operation_ber_.az(filter__ber_);
      operation_ber_.@as(99);
      break;
    }

    // Operation 4 uses ReqEntryBER(true), so each attribute carries its modify operation, under
    // tag 102 (0x66).
    case 4:   {
      operation_ber_.aw(ipw61b2.r(dn));
      operation_ber_.az(ReqEntryBER(true));
      operation_ber_.@as(102);
      break;
    }

    // Modify-DN request (0x6C) built from dn, newRdn and deleteOldRdn.
    case 5:   {
      operation_ber_.aw(ipw61b2.r(dn));
      operation_ber_.aw(ipw61b2.r(newRdn));
      operation_ber_.ad(deleteOldRdn);
      operation_ber_.@as(108);
      break;
    }

    // Operation 6 sends the attributes without modify operations, under tag 104 (0x68).
    case 6:   {
      operation_ber_.aw(ipw61b2.r(dn));
      operation_ber_.az(ReqEntryBER(false));
      operation_ber_.@as(104);
      break;
    }

    // The delete request is primitive tag 74 (0x4A), with the DN itself as its content.
    case 7:   {
      operation_ber_.ab(ipw61b2.r(dn),74);
      break;
    }

    // Compare (0x6E) uses only row 0 of the attribute lists as the assertion.
    case 8:   {
      filter__ber_.aw(ipw61b2.r((ipw61s)attributeTypes.b(0)));
      filter__ber_.aw((byte[])attributeValues.b(0));
      filter__ber_.u();
      operation_ber_.aw(ipw61b2.r(dn));
      operation_ber_.az(filter__ber_);
      operation_ber_.@as(110);
      break;
    }

    case 9:   {
      operation_ber_.e(abandonMessageId,80);
      break;
    }

    // Extended request envelope, tag 119 (0x77), holding the name ah and value ai.
    case 10:   {
      operation_ber_.@as(119);
      operation_ber_.aw(ah);
      operation_ber_.aw(ai);
      break;
    }

    }

    // Message layout: messageId, then the operation, then an optional controls element.
    ber_.az(operation_ber_);

    ipw61d9 extended_ber_=null;
    // Only searches carry the paging (ag) and sort (ad) controls, and only when at least one of
    // them is non-empty.
    if(operation_==3)
      if(ag.w() != 0 || ad.w() != 0)
      {
        extended_ber_=new ipw61d9();
        extended_ber_.az(ag);
        extended_ber_.az(ad);
      }

    int controlIndex_;
    if(requestControlOids.g()>0)
    {
      if(extended_ber_==null)
        extended_ber_=new ipw61d9();
      
      // Each request control is sent with criticality false; its value is added only when
      // non-empty.
      for(controlIndex_=0;controlIndex_<requestControlOids.g();controlIndex_++)
      {
        ipw61d9 control_ber_=new ipw61d9();
        
        control_ber_.aw((byte[])requestControlOids.b(controlIndex_));
        
        control_ber_.ad(false);
        
        byte[] control_ev_;
        control_ev_=(byte[])requestControlValues.b(controlIndex_);
        if(control_ev_.Length>0)
          control_ber_.aw(control_ev_);
        control_ber_.u();

        extended_ber_.az(control_ber_);
      }
    }
    if(extended_ber_!=null)
    {
      // 160 (0xA0) tags the controls list as context 0 of the message.
      extended_ber_.@as(160);
      ber_.az(extended_ber_);
    }

    ber_.u();

    d3(ber_.l());

    // Unbind gets no response, so it returns without waiting.
    if (operation_ == 2) {
      return;
    }
    // Waits until cz marks the tracker done. Each pass calls hc(), and ipw61cv(336) is thrown once
    // base.f5() reports false.
    while (evx_ != null && (!evx_.b)) {
      if (!base.f5())
        throw new ipw61cv(336);
      hc();
    }
  }
  
  /// <summary>
  /// Groups the attribute rows into one element per attribute. A non-empty type, or the extra pass
  /// at index attributeCount, closes the open attribute and starts a new one. Rows cn/a, ""/b,
  /// mail/c give cn:{a,b} and mail:{c}.
  /// </summary>
  private ipw61d9 ReqEntryBER(bool includeOperations_) {

    ipw61d9 retval_=new ipw61d9();
    ipw61d9 cur_=null;
    ipw61d9 attr_=null;
    ipw61d9 entry_=null;
    int previous_type_=-1;
    
    int index_;
    for (index_ = 0; index_ <= attributeCount ; index_ ++ ) {
      
      if (index_ == attributeCount || ((ipw61s)attributeTypes.b(index_)).s() > 0) {
        if (entry_ != null) {

          entry_.q();

          cur_.az(entry_);
          cur_.u();

          // With operations included, each attribute is wrapped together with its mod operation,
          // encoded under tag 10 (ENUMERATED).
          if (previous_type_ != -1) {
            ipw61d9 modtype_changed_=new ipw61d9();
            modtype_changed_.e(previous_type_,10);
            modtype_changed_.az(cur_);
            modtype_changed_.u();

            retval_.az(modtype_changed_);
          }else{
            retval_.az(cur_);
          }
        }

        cur_=new ipw61d9();
        entry_=new ipw61d9();
        if (index_ < attributeCount) {

          cur_.aw(ipw61b2.r((ipw61s)attributeTypes.b(index_)));
          
          // The mod operation comes from the first row of each attribute; values on following rows
          // inherit it.
          previous_type_ = includeOperations_ ?
            (int)attributeModOps.b(index_) : -1;
        }
      }

      if (index_ < attributeCount) {
        entry_.aw((byte[])attributeValues.b(index_));
      }
    }

    retval_.u();
    
    return retval_;
  }

  /// <summary>
  /// Flattens one entry's attributes into fresh rows: the first value of each attribute gets its
  /// type, and further values get an empty type and DefaultModOperation. This is the shape
  /// ReqEntryBER reads.
  /// </summary>
  private void UpdateSearchResults(ipw61d9 responses_) {

    attributeCount=0;
    attributeTypes=new ipw61o();
    attributeValues=new ipw61o();
    attributeModOps=new ipw61o();
    ipw61d9 result_;
    int r_index_;

    for(r_index_=0;;r_index_++)
    {
      try {
        result_=responses_.ar(r_index_);
      } catch(ipw61bn ex_) {

        // An ipw61bn with code 447 ends the loop; any other code is rethrown.
        if(ex_.b()==447)
          break;
        
        throw ex_;
      }
      
      attributeTypes.q(ipw61b2.f(result_.aq(0)));
      
      ipw61d9 attrs_=result_.ar(1);
      byte[] attr_entry_=ipw61bp.b;
      // An attribute without values still gets one row, with an empty value.
      try {
        attr_entry_=attrs_.aq(0);
      } catch(ipw61bn ) {
      }
      attributeValues.q(attr_entry_);
      attributeModOps.q(DefaultModOperation);
      attributeCount=attributeCount+1;
      
      for(int avs_index_=1;;avs_index_++)
      {
        try {
          attributeValues.q(attrs_.aq(avs_index_));
          attributeTypes.q(ipw61bp.d);
          attributeModOps.q(DefaultModOperation);
          attributeCount=attributeCount+1;
        } catch(ipw61bn ex_) {

          if(ex_.b()==447)
            break;
          
          throw ex_;
        }
      }
    }
  }

  public int ew()  {
    int retVal=attributeCount;
    return retVal;
  }

  /// <summary>
  /// Resizes all three lists to the new count; rows from the old attributeCount upward are padded
  /// with defaults.
  /// </summary>
  public void c1(int c1_param_count){
    attributeModOps.c(c1_param_count);
    attributeTypes.c(c1_param_count);
    attributeValues.c(c1_param_count);
    for(int index_=attributeCount;index_<c1_param_count;index_++){
    attributeModOps.j(DefaultModOperation,index_);
    attributeTypes.j(ipw61bp.d,index_);
    attributeValues.j(ipw61bp.b,index_);
    }
    
    attributeCount=c1_param_count;
  }
  
  private bool IsAttributeIndexValid(int aev_index) {
    bool retVal=true;
    retVal=aev_index<attributeCount;
  return retVal;
  }

  private void CheckAttributeIndex(int aev_index) {
    if (aev_index>=attributeCount) {
      throw new ipw61cv(7301);
    }
  }

  /// <summary>
  /// Indexed getters return defaults for out-of-range indexes, while the setters throw
  /// ipw61cv(7301).
  /// </summary>
  public int c9(int aev_index) {
    int retVal=IsAttributeIndexValid(aev_index) ? (int)attributeModOps.b(aev_index) : 0;
  return retVal;
  }

  public void hk(int aev_index, int newValue) {
    CheckAttributeIndex(aev_index);
    attributeModOps.j(newValue,aev_index);
  }

  public ipw61s c2(int aev_index) {
    ipw61s retVal=IsAttributeIndexValid(aev_index) ? (ipw61s)attributeTypes.b(aev_index) : ipw61bp.d;
  return retVal;
  }

  public void h9(int aev_index, ipw61s newValue) {
    CheckAttributeIndex(aev_index);
    attributeTypes.j(ipw61b2.x(newValue),aev_index);
  }

  public byte[] c8(int aev_index) {
    byte[] retVal=IsAttributeIndexValid(aev_index) ? (byte[])attributeValues.b(aev_index) : ipw61bp.b;
  return retVal;
  }

  public void h5(int aev_index, byte[] newValue) {
    CheckAttributeIndex(aev_index);
    attributeValues.j(ipw61b2.j(newValue),aev_index);
  }

  public ipw61s ea()  {
    ipw61s retVal=dn;
    return retVal;
  }

  public void p(ipw61s p_param_dn) {
    
    // A null DN is stored as ipw61bp.d so that encoding always has a value.
    dn=p_param_dn!=null ? p_param_dn : ipw61bp.d;
  }

  public bool es()  {
    bool retVal=true;
    retVal=deleteOldRdn;
    return retVal;
  }

  public void cg(bool cg_param_deleteOldRdn){
    deleteOldRdn=cg_param_deleteOldRdn;
  }

  public int eg()  {
    int retVal=messageId;
    return retVal;
  }

  public void cz(int cz_param_messageId){
    messageId=cz_param_messageId;
  }

  public ipw61s ev()  {
    ipw61s retVal=password;
    return retVal;
  }

  public void s(ipw61s s_param_password) {
    
    password=s_param_password!=null ? s_param_password : ipw61bp.d;
  }

  public int em()  {
    int retVal=resultCode;
    return retVal;
  }

  public ipw61s et()  {
    ipw61s retVal=resultDescription;
    return retVal;
  }

  public ipw61s ej()  {
    ipw61s retVal=resultDN;
    return retVal;
  }

  public int ey()  {
    int retVal=searchDerefAliases;
    return retVal;
  }

  public void db(int db_param_derefAliases){
    searchDerefAliases=db_param_derefAliases;
  }

  public bool ex()  {
    bool retVal=true;
    retVal=searchReturnValues;
    return retVal;
  }

  public void cf(bool cf_param_returnValues){
    searchReturnValues=cf_param_returnValues;
  }

  public int eq()  {
    int retVal=searchScope;
    return retVal;
  }

  public void cy(int cy_param_searchScope){
    searchScope=cy_param_searchScope;
  }

  public int d9()  {
    int retVal=searchSizeLimit;
    return retVal;
  }

  public void c4(int c4_param_searchSizeLimit){
    searchSizeLimit=c4_param_searchSizeLimit;
  }

  public int ei()  {
    int retVal=searchTimeLimit;
    return retVal;
  }

  public void da(int da_param_searchTimeLimit){
    searchTimeLimit=da_param_searchTimeLimit;
  }

  public ipw61s eh()  {
    ipw61s retVal=f6();
    return retVal;
  }

  public void r(ipw61s r_param_server) {
    
    bq(r_param_server);
  }

  public int eu() {
    int retVal=f7();
    return retVal;
  }

  public void c7(int c7_param_port) {
    
    dv(c7_param_port);
  }

  /// <summary>
  /// Reads reqArray_ as alternating OID and data items and stops when either item of a pair is
  /// missing. Each data item passes through an ipw61c3 set with cy(8) and cx(3) before storage, and
  /// both lists are cleared first.
  /// </summary>
  public void k2(
    ipw61s reqArray_,
    ipw61o oids_,ipw61o ctrls_) {

    ipw61a arr_=new ipw61a(reqArray_);

    ipw61c3 cb_=new ipw61c3(null,base.s);
    cb_.cy(8);

    oids_.c(0);

    ctrls_.c(0);

    for(;;)
    {
      if(!arr_.g())
        break;
      ipw61s controlOid_=arr_.e();

      if(!arr_.g())
        break;
      ipw61s controlData_=arr_.e();

      cb_.dz(ipw61b2.s(controlData_));
      cb_.cx(3);

      oids_.q(ipw61b2.s(controlOid_));

      ctrls_.q(cb_.e0());
    }
  }

  /// <summary>
  /// Writes "oid value" pairs separated by spaces. Each value passes through an ipw61c3 set with
  /// cy(8) and cx(4), and an empty result is written as "-".
  /// </summary>
  public ipw61s k4(
    ipw61o oids_,ipw61o ctrls_) {

    j2cs.ipw61r sb_=new j2cs.ipw61r();
    ipw61c3 cb_=new ipw61c3(null,base.s);
    cb_.cy(8);

    for(int loop_index_=0;loop_index_<oids_.g();loop_index_++)
    {
      if(loop_index_>0)
        sb_.a(' '); //Space
      cb_.dy((byte[])ctrls_.b(loop_index_));
      cb_.cx(4);

      sb_.i(ipw61s.c(ipw61b2.g((byte[])oids_.b(loop_index_))));

      sb_.a(' '); //Space

      byte[] fileData_=cb_.ed();

      ipw61s itemname_=(fileData_.Length>0) ?
        ipw61b2.g(fileData_) :
        ipw61s.e("-"); //Dash

      sb_.i(ipw61s.c(itemname_));
    }
    ipw61s result_=sb_.g();return result_;
  }

  public ipw61s er() {
    ipw61s retVal=ac;
    return retVal;
  }
  
  /// <summary>
  /// Each item may start with "-" for reverse order and carry "/rule" for an ordering rule, so
  /// "-cn/caseIgnoreMatch" gives attribute cn, rule caseIgnoreMatch, reverse true. Empty text
  /// leaves ad empty, which disables the sort control.
  /// </summary>
  public void o(ipw61s o_param_Value) {
    ad=new ipw61d9();
    ac=ipw61b2.x(o_param_Value);
    if(ac.s()==0)
      return;

    ipw61a arr_=new ipw61a(ipw61b2.x(ac));
    ipw61d9 response_ev_content_=new ipw61d9();
    while(arr_.g())
    {
      ipw61s orderingRule_=null;
      ipw61s attr_=arr_.e();
      bool reverseOrder_=attr_.k("-");
      if (reverseOrder_) {
        attr_=ipw61s.e(attr_.o(1));
      }
      int slash_pos_=attr_.j("/");
      if (slash_pos_ != -1) {
        orderingRule_=ipw61s.e(attr_.o(slash_pos_+1));
        attr_=ipw61s.e(attr_.d(0,slash_pos_));
      }
      ipw61d9 ev_content_=new ipw61d9();
      ev_content_.aw(base.q.z(attr_));
      if(orderingRule_!=null)
        ev_content_.ab(base.q.z(orderingRule_),0x80);
      // Context 0x80 carries the ordering rule and 0x81 the reverse flag; the rule is omitted when
      // none was given.
      ev_content_.ay(reverseOrder_,0x81);
      ev_content_.u();
      response_ev_content_.az(ev_content_);
    }
    response_ev_content_.u();

    ad.aw(SortControlOid); 

    ad.ad(false);
    ad.aw(response_ev_content_.l());
    ad.u();
  }

  /// <summary>
  /// Rebuilds the paging control from the page size ae and the current cookie af; with ae zero, ag
  /// stays empty.
  /// </summary>
  internal void ek() {
    ag=new ipw61d9();
    
    if(ae==0)
      return;

    ipw61d9 paging_content_=new ipw61d9();
    
    paging_content_.aj(ae);
    paging_content_.aw(af);
    
    paging_content_.u();
    
    ag.aw(PagedResultsControlOid);
    
    ag.ad(false);
    ag.aw(paging_content_.l());
    ag.u();
  }
  
  public int ed() {
    int retVal=ae;
    return retVal;
  }
  
  public void c0(int c0_param_Value) {
    
    ae=c0_param_Value;
    
    // A new page size restarts paging, so the cookie is cleared before the control is rebuilt.
    af=ipw61bp.b;
    ek();
  }

  /// <summary>
  /// Maps an LDAP result code to bracketed text; unlisted codes give an empty string.
  /// </summary>
  internal static ipw61s ct(int resultCode_)
  {
    ipw61s result_;
    switch (resultCode_)
    {
    case 0/*Success*/:{
      result_=ipw61s.e("[ok]");
      break;
    }
    case 1/*Operations Error*/:{
      result_=ipw61s.e("[operations error]");
      break;
    }
    case 2/*Protocol Error*/:{
      result_=ipw61s.e("[protocol error]");
      break;
    }
    case 3/*Time Limit Exceeded*/:{
      result_=ipw61s.e("[time limit exceeded]");
      break;
    }
    case 4/*Size Limit Exceeded*/:{
      result_=ipw61s.e("[size limit exceeded]");
      break;
    }
    case 5/*Compare False*/:{
      result_=ipw61s.e("[false]");
      break;
    }
    case 6/*Compare True*/:{
      result_=ipw61s.e("[true]");
      break;
    }
    case 7/*Auth Method Not Supported*/:{
      result_=ipw61s.e("[auth method not supported]");
      break;
    }
    case 8/*Strong Auth Required*/:{
      result_=ipw61s.e("[strong auth required]");
      break;
    }
    case 16/*No Such Attribute*/:{
      result_=ipw61s.e("[no such attribute]");
      break;
    }
    case 17/*Undefined Attribute Type*/:{
      result_=ipw61s.e("[undefined attribute type]");
      break;
    }
    case 18/*Inappropriate Matching*/:{
      result_=ipw61s.e("[inappropriate matching]");
      break;
    }
    case 19/*Constraint Violation*/:{
      result_=ipw61s.e("[constraint violation]");
      break;
    }
    case 20/*Attribute or Value Exists*/:{
      result_=ipw61s.e("[attribute or value exists]");
      break;
    }
    case 21/*Invalid Attribute Syntax*/:{
      result_=ipw61s.e("[invalid attribute syntax]");
      break;
    }
    case 32/*No Such Object*/:{
      result_=ipw61s.e("[no such object]");
      break;
    }
    case 33/*Alias Problem*/:{
      result_=ipw61s.e("[alias problem]");
      break;
    }
    case 34/*Invalid DN Syntax*/:{
      result_=ipw61s.e("[invalid dn syntax]");
      break;
    }
    case 35/*Is Leaf*/:{
      result_=ipw61s.e("[is leaf]");
      break;
    }
    case 36/*Alias Dereferencing Problem*/:{
      result_=ipw61s.e("[alias dereferencing problem]");
      break;
    }
    case 48/*Inappropriate Authentication*/:{
      result_=ipw61s.e("[inappropriate authentication]");
      break;
    }
    case 49/*Invalid Credentials*/:{
      result_=ipw61s.e("[invalid credentials]");
      break;
    }
    case 50/*Insufficient Access Rights*/:{
      result_=ipw61s.e("[insufficient access rights]");
      break;
    }
    case 51/*Busy*/:{
      result_=ipw61s.e("[busy]");
      break;
    }
    case 52/*Unavailable*/:{
      result_=ipw61s.e("[unavailable]");
      break;
    }
    case 53/*Unwilling To Perform*/:{
      result_=ipw61s.e("[unwilling to perform]");
      break;
    }
    case 54/*Loop Detect*/:{
      result_=ipw61s.e("[loop detect]");
      break;
    }
    case 64/*Naming Violation*/:{
      result_=ipw61s.e("[naming violation]");
      break;
    }
    case 65/*Object Class Violation*/:{
      result_=ipw61s.e("[object class violation]");
      break;
    }
    case 66/*Not Allowed on Non Leaf*/:{
      result_=ipw61s.e("[not allowed on non leaf]");
      break;
    }
    case 67/*Not Allowed on RDN*/:{
      result_=ipw61s.e("[not allowed on rdn]");
      break;
    }
    case 68/*Entry Already Exists*/:{
      result_=ipw61s.e("[entry already exists]");
      break;
    }
    case 69/*Object Class Mods Prohibited*/:{
      result_=ipw61s.e("[object class mods prohibited]");
      break;
    }
    case 80/*Other*/:{
      result_=ipw61s.e("[other]");
      break;
    }
    default:{
      result_=ipw61s.e("");
      break;
    }
    }
    return result_;
  }

  /// <summary>
  /// Reads each response control as an OID at index 0 plus an optional value. The first control
  /// that cannot be read ends the loop.
  /// </summary>
  internal void la(ipw61d9 controls_) {
    ipw61d9 control_ber_;
    ipw61d9 controlParts_=null;
    byte[] controlOID_,controlEvData_;
    
    for(int loop_index_=0;;loop_index_++)
    {
    try {
      control_ber_=controls_.ar(loop_index_);

      controlOID_=control_ber_.aq(0);
      
      int controlPart_index_=1;
      try {
        controlParts_=control_ber_.ar(controlPart_index_);
      } catch(ipw61bn ) {
      }
      
    // When the part at index 1 reports s() of 1, the value is taken from index 2 instead.
    if(controlParts_!=null && controlParts_.s()==1)
      try {
        controlParts_=control_ber_.ar(controlPart_index_+=1);
      } catch(ipw61bn ) {
      } 

    controlEvData_=(controlParts_!=null) ?
      control_ber_.aq(controlPart_index_) :
      ipw61bp.b;
    } catch(ipw61bn ) {
      break;
    }
    try { 
      // A paged-results control stores its cookie in af, and while paging is active it is not
      // added to the response control lists.
      if(ipw61j.i(controlOID_,PagedResultsControlOid)) {
        controlParts_.t();

        af=controlParts_.aq(1);
        if(ag.w() != 0) continue;
      }

      responseControlOids.q(controlOID_);
      responseControlValues.q(controlEvData_);
    } catch(ipw61bn ) { }
  }
  }

  /// <summary>
  /// Appends URLs until reading the next index throws, which ends the loop.
  /// </summary>
  private void UpdateReferralUrls(ipw61d9 urls_)
  {
    try {
      for(int loop_index_=0;;loop_index_++)
      {
        ab.q(ipw61b2.f(urls_.aq(loop_index_)));
      }
    }catch (ipw61bn ) { }
  }

  /// <summary>
  /// Appends ev_ to receiveBuffer and processes every complete message. Within a message, index 0
  /// is the id, 1 the response and 2 the optional controls.
  /// </summary>
  public override void cz(byte[] ev_, bool continue_) {

    receiveBuffer.av(ev_);

    try
    {
      while(receiveBuffer.j())
      {
        // Stops immediately, leaving the rest buffered, when go() is false.
        if (!go())
          return;
        ipw61d9 messageBER_=receiveBuffer.i();
        
        int messageId_=messageBER_.am(0);
        // With the option on, a message that does not match the pending request, or arrives after
        // it has finished, is skipped and the next buffered message is read.
        if (ignoreUnidentifiedPackets && ((ipw61b6)this).b != null)
          if (((ipw61b6)this).b.a != messageId_ || ((ipw61b6)this).b.b)
            continue;

        ipw61d9 response_ber_= messageBER_.ar(1);

        int responseType_=response_ber_.w();
        switch(responseType_) {

        // These tags are the final responses to bind, search, modify, add, delete, modify-DN and
        // compare. A missing server message is replaced by ct's text, so result code 32 with an
        // empty message gives "[no such object]".
        case 97:
        case 101:
        case 103:
        case 105:
        case 107:
        case 109:
        case 111:
          resultCode=response_ber_.am(0);

          resultDN=ipw61b2.f(response_ber_.aq(1)); //Matched DN

          resultDescription=ipw61b2.f(response_ber_.aq(2)); //Error Message

          if(resultDescription.s()==0) //If no error message was passed from the LDAP server, then create one here...
            resultDescription=ct(resultCode);

          try {
            UpdateReferralUrls(response_ber_.ar(3)); //Referrals
          } catch(System.Exception) {
          }

          // Search done (101) is finished in the second switch, because paging may continue the
          // search.
          if (responseType_ != 101) {
            k6(messageId_, resultDN, resultCode, resultDescription);

            ab=new ipw61o(); //Reset referral urls...

            if(((ipw61b6)this).b != null) ((ipw61b6)this).b.b=true; //Successfully transferred...
          }

          break;

        case 115:
          // Each reference URL is reported through h8 with resultDN set to that URL; the loop ends
          // when reading the next index throws.
          if (includeSearchReferences)
          {
            try {
              for(int sr_count_=0;;sr_count_++)
              {
                resultDN=ipw61b2.f(response_ber_.aq(sr_count_));

                h8(messageId_, resultDN);
              }
            } catch(ipw61bn ) {
            }
          }
          break;

        // A search entry replaces the attribute rows before h8 fires, so handlers read that
        // entry's rows.
        case 100:
        {
          resultDN=ipw61b2.f(response_ber_.aq(0));
          ipw61d9 entryAttributes_=response_ber_.ar(1);
          UpdateSearchResults(entryAttributes_);

          h8(messageId_, resultDN);

          break;
        }

        case 120:
        {
          resultCode=response_ber_.am(0);
          resultDN=ipw61b2.f(response_ber_.aq(1));
          resultDescription=ipw61b2.f(response_ber_.aq(2));
          if(resultDescription.s()==0) //If no error message was passed from the LDAP server, then create one here...
            resultDescription=ct(resultCode);

          try {
            // Name and value are optional, so a missing field becomes ipw61bp.b.
            ah=response_ber_.aq(3);
          } catch(ipw61bn ) {
            ah=ipw61bp.b;
          }

          try {
            ai=response_ber_.aq(4);
          } catch(ipw61bn ) {
            ai=ipw61bp.b;
          }

          k1(messageId_, resultDN, resultCode, resultDescription,
          base.q.l(ah),
          ai);

          if(((ipw61b6)this).b != null) ((ipw61b6)this).b.b=true; //Successfully transferred...

          break;
        }

        default:
          // An unknown response type is stored in ((ipw61b6)this).a, which LdapExecLocal's finally
          // block rethrows when it is set, and is also reported through de.
          resultCode=LDAP_PROTOCOL_ERROR;
          resultDescription=ipw61s.e("unknown response type: "+response_ber_.w()+".");
          ((ipw61b6)this).a=new ipw61bn(LDAP_PROTOCOL_ERROR,ipw61s.l(ipw61s.e("LDAP protocol error. "),resultDescription));
          de(((ipw61b6)this).a);
          break;

        }

        switch(responseType_) {

        // Response controls are parsed for final responses; failure to read them is ignored.
        case 97:
        case 103:
        case 105:
        case 107:
        case 109:
        case 111:
          try {
            la(messageBER_.ar(2));
          } catch(ipw61bn ) {
          }

          break;

        case 101:
          // The cookie is cleared first, so a search done without a paged-results control ends
          // paging.
          af=ipw61bp.b;
          try {
            la(messageBER_.ar(2));
          } catch(ipw61bn ) {
          }
          // If a cookie came back, k3 may cancel. Otherwise, while paging is active, the next page
          // is requested with a null tracker, so no nested wait runs and the outer wait keeps
          // looping until a later search done marks the tracker.
          if (af.Length > 0)
          {
          bool[] cancel_=new bool[1];
          k3(messageId_, resultDN, resultCode, resultDescription,cancel_);
          if(ag.w() != 0 && !cancel_[0])
          {
            ek();
            InternalExecute(3,null);
          }else{
            if(((ipw61b6)this).b != null) ((ipw61b6)this).b.b=true; //Successfully transferred...
          }
          }else
          {
          k5(messageId_, resultDN, resultCode, resultDescription);

          ab=new ipw61o(); //Reset referral urls...

          if(((ipw61b6)this).b != null) ((ipw61b6)this).b.b=true; //Successfully transferred...
          }
          break;

        }
      }
    }catch (ipw61bn iavex_)
    {
      // A parse failure is reported through de and ends processing of this batch.
      de(iavex_);
    }

    // Runs after both normal completion and a reported error.
    receiveBuffer.k();
  }

  public override void dc(int direction_, ipw61s info_) {
    
    // The forwarders below pass events to ap only when the container was an ipw61a5.
    if (ap != null) {
      ap.a0(direction_, info_);
    }
  }
  
  public override void db(ipw61s host_, int port_, ipw61s status_, ipw61s description_) {
    
    if (ap != null) {
      ap.a0(host_, port_, status_);
    }
  }
  
  public override void dd(int logType_, ipw61s message_) {
  if (ap!=null) {
    // Log messages are forwarded only when ((ipw61b6)this).f is set or base.e is zero.
    if (((ipw61b6)this).f != null || base.e==0)
      ap.a1(logType_, message_);
  }
}
  
  public override void de(ipw61bn ex_) {
  if (ap!=null) {
    ap.a2(ex_.b(), ex_.da());
  }
  }

  public virtual void k6(int messageId_, ipw61s matchedDN_, int resultCode_, ipw61s resultMessage_) {
    if (ap!=null) {
    
    ap.a0(messageId_, matchedDN_, resultCode_, resultMessage_);
  }}

  public virtual void h8(int messageId_, ipw61s dn_) {
    if (ap!=null) {
    
    ap.a3(messageId_, dn_);
  }}

  public virtual void k5(int messageId_, ipw61s matchedDN_, int resultCode_, ipw61s resultMessage_) {
    if (ap!=null) {
    
    ap.a1(messageId_, matchedDN_, resultCode_, resultMessage_);
  }}

  public virtual void k3(int messageId_, ipw61s matchedDN_, int resultCode_, ipw61s resultMessage_, bool[] cancel_) {
    if (ap!=null) {
    
    ap.a0(messageId_, matchedDN_, resultCode_, resultMessage_, cancel_);
  }}

  public virtual void k1(int messageId_, ipw61s matchedDN_, int resultCode_, ipw61s resultMessage_, ipw61s responseOID_, byte[] responseValue_) {
    if (ap!=null) {
    
    ap.a0(messageId_, matchedDN_, resultCode_, resultMessage_, responseOID_, responseValue_);
  }}
  
  private const int LDAP_PROTOCOL_ERROR=336;
  private static byte[] PagedResultsControlOid=ipw61b2.s(ipw61s.e("1.2.840.113556.1.4.319")); //Paged results control
  private static byte[] SortControlOid=ipw61b2.s(ipw61s.e("1.2.840.113556.1.4.473")); //Server-side sort request control
  /// <summary>
  /// Mod operation given to rows created by UpdateSearchResults and c1.
  /// </summary>
  private static int DefaultModOperation=0;
}}
