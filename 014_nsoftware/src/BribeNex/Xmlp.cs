using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using nsoftware.core;
using nsoftware.core.j2cs;
using nsoftware.BribeNex;

namespace nsoftware.BribeNex {
/// <summary>
///   The Xmlp component provides an XML pull parsing interface.
/// </summary>
/// <remarks>
///   <para>The Xmlp component provides properties and events for parsing XML-formatted text.  Events are fired for each individual XML token.  Parsing state may also be retrieved at any time.</para>
/// </remarks>
/// <example>
/// 	<para> This is a simple example that creates an object of type Xmlp, sets its <see cref="Xmlp.XPath"/> property, and then traverses the specified XML document with the <see cref="Xmlp.OnCharacters"/>, <see cref="Xmlp.OnEndElement"/>, and <see cref="Xmlp.OnStartElement"/> events.</para>
/// 	<code>
/// static void DoParse(string xmlFile) {
///     myParser = new Xmlp();
///     myParser.XPath = "//root";
///     myParser.OnCharacters += new Xmlp.OnCharactersHandler(OnCharactersCB);
///     myParser.OnEndElement += new Xmlp.OnEndElementHandler(OnEndElementCB);
///     myParser.OnStartElement += new Xmlp.OnStartElementHandler(OnStartElementCB);
/// 
///     myParser.ParseFile(xmlFile);
///     myParser.OnCharacters -= new Xmlp.OnCharactersHandler(OnCharactersCB);
///     myParser.OnEndElement -= new Xmlp.OnEndElementHandler(OnEndElementCB);
///     myParser.OnStartElement -= new Xmlp.OnStartElementHandler(OnStartElementCB);
/// }
/// 
/// static void OnCharactersCB(object sender, XmlpCharactersEventArgs e) {
///     Console.WriteLine(e.Text);
/// }
/// static void OnEndElementCB(object sender, XmlpEndElementEventArgs e) {
///     Console.WriteLine(e.Element + " " + e.QName + " " + e.Namespace);
/// }
/// static void OnStartElementCB(object sender, XmlpStartElementEventArgs e) {
///     Console.WriteLine(e.Element + " " + e.QName + " " + e.Namespace);
/// }
/// 		</code>
/// </example>
public class Xmlp : System.ComponentModel.Component, nsoftware.core.ipw61c7{
  /// <summary>
  /// Every property, method and indexer below forwards to this one instance, and it is also handed
  /// this component as the receiver of its callbacks.
  /// </summary>
  internal nsoftware.core.ipw61d4 obj;

  private AttrNameIndexer _AttrName;
  private AttrNamespaceIndexer _AttrNamespace;
  private AttrPrefixIndexer _AttrPrefix;
  private AttrValueIndexer _AttrValue;
  private ElementsIndexer _Elements;
  private NamespacesIndexer _Namespaces;
  private PrefixesIndexer _Prefixes;

/// <summary>
/// The parameterless constructor passes a null container and a null init string; the four-argument
/// constructor below does all the setup.
/// </summary>
public Xmlp() : this((System.ComponentModel.IContainer)null, (String)null) {
}

/// <summary>
///   The Xmlp component provides an XML pull parsing interface.
/// </summary>
public Xmlp(System.ComponentModel.IContainer container) : this(container, (String)null) {
}

/// <summary>
///   The Xmlp component provides an XML pull parsing interface.
/// </summary>
public Xmlp(String initstr) : this((System.ComponentModel.IContainer)null, initstr) {
}

/// <summary>
///   The Xmlp component provides an XML pull parsing interface.
/// </summary>
public Xmlp(System.ComponentModel.IContainer container, String initstr) {
	if (container != null) container.Add(this);


  // If creating obj or any setup call throws ipw61bn, the exception is dropped and construction
  // goes on. Any field not yet assigned stays null.
  try {
      obj = new nsoftware.core.ipw61d4(this, this);

        // Each indexer keeps a reference to the same obj, so reading an indexer always reflects
        // the parser's current state rather than a snapshot.
        _AttrName = new AttrNameIndexer(obj);
      _AttrNamespace = new AttrNamespaceIndexer(obj);
      _AttrPrefix = new AttrPrefixIndexer(obj);
      _AttrValue = new AttrValueIndexer(obj);
        _Elements = new ElementsIndexer(obj);
      _Namespaces = new NamespacesIndexer(obj);
      _Prefixes = new PrefixesIndexer(obj);

        // These calls are the ones the BuildDOM, FlushOnEOL and Validate setters make, giving each
        // the true value its DefaultValue attribute declares.
        obj.ch(true);
      obj.cl(true);
      obj.ci(true);
      // This is the call the XPath setter makes, here with an empty string, matching the empty
      // DefaultValue of XPath.
      obj.x(nsoftware.core.j2cs.ipw61s.e(""));
  } catch (nsoftware.core.ipw61bn) {
  }
  // A null init string is passed on as an empty string, so the call always receives a non-null
  // value.
  if (initstr != null) {
    nsoftware.core.ipw61c8.checkLicense(54, typeof(Xmlp), initstr);
  } else {
    nsoftware.core.ipw61c8.checkLicense(54, typeof(Xmlp), "");
  }

}//Constructor

private void MyDispose() {
  obj.Dispose();
}


#region Managed Implementation
#pragma warning disable 1591



/// <summary>
/// The finally block makes sure base.Dispose runs even when disposing obj throws.
/// </summary>
protected override void Dispose(bool disposing) {
  try {
    MyDispose();

  } finally {
    base.Dispose(disposing);
  }
}//Dispose



/// <summary>
///   Not applicable to this component.
/// </summary>
public String About {
  // The getter always returns an empty string and the setter ignores its value.
  get {
    String retval = "";
    return retval;
  }
  set {
  }
}


#region Events for Xmlp

public delegate void OnCharactersHandler(object sender, XmlpCharactersEventArgs e);
public delegate void OnCommentHandler(object sender, XmlpCommentEventArgs e);
public delegate void OnEndElementHandler(object sender, XmlpEndElementEventArgs e);
public delegate void OnEndPrefixMappingHandler(object sender, XmlpEndPrefixMappingEventArgs e);
public delegate void OnErrorHandler(object sender, XmlpErrorEventArgs e);
public delegate void OnEvalEntityHandler(object sender, XmlpEvalEntityEventArgs e);
public delegate void OnIgnorableWhitespaceHandler(object sender, XmlpIgnorableWhitespaceEventArgs e);
public delegate void OnMetaHandler(object sender, XmlpMetaEventArgs e);
public delegate void OnPIHandler(object sender, XmlpPIEventArgs e);
public delegate void OnSpecialSectionHandler(object sender, XmlpSpecialSectionEventArgs e);
public delegate void OnStartElementHandler(object sender, XmlpStartElementEventArgs e);
public delegate void OnStartPrefixMappingHandler(object sender, XmlpStartPrefixMappingEventArgs e);

/// <summary>
/// An XML Character token was found, matching the *XPath* property of the Xmlp component.
/// 
/// This event is fired for each character token found in the XML document passed to the Xmlp component.
/// </summary>
public event OnCharactersHandler OnCharacters;
/// <summary>
/// An XML comment was found in the XML document passed to the Xmlp component.
/// </summary>
public event OnCommentHandler OnComment;
/// <summary>
/// An XML End Element token was found, matching the *XPath* property of the Xmlp component.
/// 
/// This event is fired for each end element found in the XML document passed to the Xmlp component.
/// </summary>
public event OnEndElementHandler OnEndElement;
public event OnEndPrefixMappingHandler OnEndPrefixMapping;
/// <summary>
/// Information about errors during data delivery.
/// </summary>
public event OnErrorHandler OnError;
/// <summary>
/// The Xmlp component has passed a general entity reference to the application for evaluation.
/// 
/// The application may view and optionally update the value of the entity in the *Value* parameter.
/// </summary>
public event OnEvalEntityHandler OnEvalEntity;
public event OnIgnorableWhitespaceHandler OnIgnorableWhitespace;
public event OnMetaHandler OnMeta;
/// <summary>
/// An XML Processing Instruction token was found, matching the *XPath* property of the Xmlp component.
/// 
/// This event is fired for each processing instruction token found in the XML document passed to the Xmlp component.
/// </summary>
public event OnPIHandler OnPI;
/// <summary>
/// An XML special section token was found, matching the *XPath* property of the Xmlp component.
/// 
/// This event is fired for each special section found in the XML document passed to the Xmlp component.
/// </summary>
public event OnSpecialSectionHandler OnSpecialSection;
/// <summary>
/// An XML Start Element token was found, matching the *XPath* property of the Xmlp component.
/// 
/// This event is fired for each start element found in the XML document passed to the Xmlp component.
/// </summary>
public event OnStartElementHandler OnStartElement;
public event OnStartPrefixMappingHandler OnStartPrefixMapping;

// ipw61c7 implementation
void ipw61c7.cb(byte[] text){
  // No event args object is built when nobody has subscribed.
  if (OnCharacters != null) {
    XmlpCharactersEventArgs e = new XmlpCharactersEventArgs();
    e._TextB = text;
    // A handler exception is wrapped in ipw61bn. It reaches the parser only when obj.hh() is
    // false; otherwise it is dropped and parsing carries on. Every callback below follows the same
    // rule.
    try {
      OnCharacters(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//cb
void ipw61c7.cj(ipw61s text){
  if (OnComment != null) {
    XmlpCommentEventArgs e = new XmlpCommentEventArgs();
    e._Text = ipw61s.c(text);
    try {
      OnComment(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//cj
/// <summary>
/// Start and end element callbacks carry the same four values. isEmpty is copied through unchanged
/// so a handler can tell a self-closing element apart.
/// </summary>
void ipw61c7.ch(ipw61s nameSpace, ipw61s element, ipw61s QName, bool isEmpty){
  if (OnEndElement != null) {
    XmlpEndElementEventArgs e = new XmlpEndElementEventArgs();
    e._Namespace = ipw61s.c(nameSpace);
    e._Element = ipw61s.c(element);
    e._QName = ipw61s.c(QName);
    e._IsEmpty = isEmpty;
    try {
      OnEndElement(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//ch
void ipw61c7.cd(ipw61s prefix){
  if (OnEndPrefixMapping != null) {
    XmlpEndPrefixMappingEventArgs e = new XmlpEndPrefixMappingEventArgs();
    e._Prefix = ipw61s.c(prefix);
    try {
      OnEndPrefixMapping(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//cd
void ipw61c7.ca(int errorCode, ipw61s description){
  if (OnError != null) {
    XmlpErrorEventArgs e = new XmlpErrorEventArgs();
    e._ErrorCode = errorCode;
    e._Description = ipw61s.c(description);
    try {
      OnError(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//ca
/// <summary>
/// value is an in/out slot: value[0] is read into the event args before the handler runs and
/// written back after it.
/// </summary>
void ipw61c7.cf(ipw61s entity, ipw61s[] value){
  if (OnEvalEntity != null) {
    XmlpEvalEntityEventArgs e = new XmlpEvalEntityEventArgs();
    e._Entity = ipw61s.c(entity);
    e._Value = ipw61s.c(value[0]);
    try {
      OnEvalEntity(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
    // This write-back also runs when the handler threw and the exception was dropped, so any
    // change made before the throw is kept. With no subscriber, value[0] is left untouched.
    value[0] = ipw61s.e(e._Value);
  }
}//cf
void ipw61c7.ce(ipw61s text){
  if (OnIgnorableWhitespace != null) {
    XmlpIgnorableWhitespaceEventArgs e = new XmlpIgnorableWhitespaceEventArgs();
    e._Text = ipw61s.c(text);
    try {
      OnIgnorableWhitespace(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//ce
void ipw61c7.cl(ipw61s text){
  if (OnMeta != null) {
    XmlpMetaEventArgs e = new XmlpMetaEventArgs();
    e._Text = ipw61s.c(text);
    try {
      OnMeta(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//cl
void ipw61c7.ci(ipw61s text){
  if (OnPI != null) {
    XmlpPIEventArgs e = new XmlpPIEventArgs();
    e._Text = ipw61s.c(text);
    try {
      OnPI(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//ci
void ipw61c7.ck(ipw61s sectionId, ipw61s text){
  if (OnSpecialSection != null) {
    XmlpSpecialSectionEventArgs e = new XmlpSpecialSectionEventArgs();
    e._SectionId = ipw61s.c(sectionId);
    e._Text = ipw61s.c(text);
    try {
      OnSpecialSection(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//ck
void ipw61c7.cg(ipw61s nameSpace, ipw61s element, ipw61s QName, bool isEmpty){
  if (OnStartElement != null) {
    XmlpStartElementEventArgs e = new XmlpStartElementEventArgs();
    e._Namespace = ipw61s.c(nameSpace);
    e._Element = ipw61s.c(element);
    e._QName = ipw61s.c(QName);
    e._IsEmpty = isEmpty;
    try {
      OnStartElement(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//cg
void ipw61c7.cc(ipw61s prefix, ipw61s URI){
  if (OnStartPrefixMapping != null) {
    XmlpStartPrefixMappingEventArgs e = new XmlpStartPrefixMappingEventArgs();
    e._Prefix = ipw61s.c(prefix);
    e._URI = ipw61s.c(URI);
    try {
      OnStartPrefixMapping(this, e);
    } catch (System.Exception ex) {
      ipw61bn err = new ipw61bn(ex);
      if (!obj.hh()) throw err;
    }
  }
}//cc
#endregion
/// <summary>
/// Index-based property for AttrName.
/// </summary>
public class AttrNameIndexer {
  private nsoftware.core.ipw61d4 obj;

  internal AttrNameIndexer(object obj) {
    this.obj = (nsoftware.core.ipw61d4)obj;
  }//Constructor

  /// <summary>
  /// The index is passed through unchecked; any range check is up to obj.
  /// </summary>
  public String this[int index] {
    get {
      try {
         return ipw61s.c(obj.cv(index));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexXmlpException(e);
      }
    }
  }
}//AttrNameIndexer
/// <summary>
/// Index-based property for AttrNamespace.
/// </summary>
public class AttrNamespaceIndexer {
  private nsoftware.core.ipw61d4 obj;

  internal AttrNamespaceIndexer(object obj) {
    this.obj = (nsoftware.core.ipw61d4)obj;
  }//Constructor

  public String this[int index] {
    get {
      try {
         return ipw61s.c(obj.c0(index));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexXmlpException(e);
      }
    }
  }
}//AttrNamespaceIndexer
/// <summary>
/// Index-based property for AttrPrefix.
/// </summary>
public class AttrPrefixIndexer {
  private nsoftware.core.ipw61d4 obj;

  internal AttrPrefixIndexer(object obj) {
    this.obj = (nsoftware.core.ipw61d4)obj;
  }//Constructor

  public String this[int index] {
    get {
      try {
         return ipw61s.c(obj.cz(index));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexXmlpException(e);
      }
    }
  }
}//AttrPrefixIndexer
/// <summary>
/// Index-based property for AttrValue.
/// </summary>
public class AttrValueIndexer {
  private nsoftware.core.ipw61d4 obj;

  internal AttrValueIndexer(object obj) {
    this.obj = (nsoftware.core.ipw61d4)obj;
  }//Constructor

  public String this[int index] {
    get {
      try {
         return ipw61s.c(obj.cw(index));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexXmlpException(e);
      }
    }
  }
}//AttrValueIndexer
/// <summary>
/// Index-based property for Elements.
/// </summary>
public class ElementsIndexer {
  private nsoftware.core.ipw61d4 obj;

  internal ElementsIndexer(object obj) {
    this.obj = (nsoftware.core.ipw61d4)obj;
  }//Constructor

  public String this[int index] {
    get {
      try {
         return ipw61s.c(obj.cx(index));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexXmlpException(e);
      }
    }
  }
}//ElementsIndexer
/// <summary>
/// Index-based property for Namespaces.
/// </summary>
public class NamespacesIndexer {
  private nsoftware.core.ipw61d4 obj;

  internal NamespacesIndexer(object obj) {
    this.obj = (nsoftware.core.ipw61d4)obj;
  }//Constructor

  public String this[int index] {
    get {
      try {
         return ipw61s.c(obj.cy(index));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexXmlpException(e);
      }
    }
  }
}//NamespacesIndexer
/// <summary>
/// Index-based property for Prefixes.
/// </summary>
public class PrefixesIndexer {
  private nsoftware.core.ipw61d4 obj;

  internal PrefixesIndexer(object obj) {
    this.obj = (nsoftware.core.ipw61d4)obj;
  }//Constructor

  public String this[int index] {
    get {
      try {
         return ipw61s.c(obj.cu(index));
      } catch (nsoftware.core.ipw61bn e) {
        throw new BribeNexXmlpException(e);
      }
    }
  }
}//PrefixesIndexer


/// <summary>
/// This count reads obj directly and is not wrapped in a try block, unlike the indexers. The same
/// holds for ElementCount, NamespaceCount, Offset and XChildren.
/// </summary>
[DefaultValue(0)]
public int AttrCount {
  get {
    int retval = obj.et();
    return retval;
  }
}


/// <summary>
/// Index-based property for AttrName.
/// </summary>
public AttrNameIndexer AttrName {
  // The setter replaces the indexer object itself, not an attribute value. Assigning null makes
  // later AttrName[i] reads throw NullReferenceException. The other indexer properties behave the
  // same way.
  get { return _AttrName; }
  set { _AttrName = value; }
}


/// <summary>
/// Index-based property for AttrNamespace.
/// </summary>
public AttrNamespaceIndexer AttrNamespace {
  get { return _AttrNamespace; }
  set { _AttrNamespace = value; }
}


/// <summary>
/// Index-based property for AttrPrefix.
/// </summary>
public AttrPrefixIndexer AttrPrefix {
  get { return _AttrPrefix; }
  set { _AttrPrefix = value; }
}


/// <summary>
/// Index-based property for AttrValue.
/// </summary>
public AttrValueIndexer AttrValue {
  get { return _AttrValue; }
  set { _AttrValue = value; }
}


/// <summary>
/// Whether the parser builds a DOM of the XML document; defaults to true.
/// </summary>
[DefaultValue(true)]
public bool BuildDOM {
  get {
    bool retval = obj.er();
    return retval;
  }
  set {
    try {
           // Parser errors from setters are rethrown as BribeNexXmlpException; getters pass obj's
           // value through without wrapping.
           obj.ch(value);
    } catch (nsoftware.core.ipw61bn e) {
      throw new BribeNexXmlpException(e);
    }
  }
}

/// <summary>
/// Index-based property for Elements.
/// </summary>
public ElementsIndexer Elements {
  get { return _Elements; }
  set { _Elements = value; }
}


[DefaultValue(0)]
public int ElementCount {
  get {
    int retval = obj.ez();
    return retval;
  }
}

/// <summary>
/// Lists additional characters to be considered part of legal names and tokens; defaults to empty.
/// 
/// This property is useful when dealing with non-standard qualified names.
/// </summary>
[DefaultValue("")]
public String ExtraNameChars {
  get {
    String retval = ipw61s.c(obj.el());
    return retval;
  }
  set {
    try {
           // The value is converted with ipw61s.e before it is stored and converted back with
           // ipw61s.c when read.
           obj.r(ipw61s.e(value));
    } catch (nsoftware.core.ipw61bn e) {
      throw new BribeNexXmlpException(e);
    }
  }
}

/// <summary>
/// Lists additional characters to be considered part of a whitespace string, defaults to empty.
/// 
/// This property is useful when dealing with non-standard white space characters.
/// </summary>
[DefaultValue("")]
public String ExtraSpaceChars {
  get {
    String retval = ipw61s.c(obj.ep());
    return retval;
  }
  set {
    try {
           obj.s(ipw61s.e(value));
    } catch (nsoftware.core.ipw61bn e) {
      throw new BribeNexXmlpException(e);
    }
  }
}

/// <summary>
/// If true, the Xmlp component will return when the caret exceeds a linefeed in the XML text; defaults to true.
/// </summary>
[DefaultValue(true)]
public bool FlushOnEOL {
  get {
    bool retval = obj.e1();
    return retval;
  }
  set {
    try {
           obj.cl(value);
    } catch (nsoftware.core.ipw61bn e) {
      throw new BribeNexXmlpException(e);
    }
  }
}

/// <summary>
/// Index-based property for Namespaces.
/// </summary>
public NamespacesIndexer Namespaces {
  get { return _Namespaces; }
  set { _Namespaces = value; }
}


[DefaultValue(0)]
public int NamespaceCount {
  get {
    int retval = obj.ew();
    return retval;
  }
}


[DefaultValue(0)]
public int Offset {
  get {
    int retval = obj.ek();
    return retval;
  }
}

/// <summary>
/// Index-based property for Prefixes.
/// </summary>
public PrefixesIndexer Prefixes {
  get { return _Prefixes; }
  set { _Prefixes = value; }
}


/// <summary>
/// Whether the XML document is to be verified for well-formedness; defaults to true.
/// </summary>
[DefaultValue(true)]
public bool Validate {
  get {
    bool retval = obj.e0();
    return retval;
  }
  set {
    try {
           obj.ci(value);
    } catch (nsoftware.core.ipw61bn e) {
      throw new BribeNexXmlpException(e);
    }
  }
}

[DefaultValue(0)]
public int XChildren {
  get {
    int retval = obj.ej();
    return retval;
  }
}

/// <summary>
/// The name of the element under the current cursor.
/// </summary>
[DefaultValue("")]
public String XElement {
  get {
    String retval = ipw61s.c(obj.e4());
    return retval;
  }
}

/// <summary>
/// The namespace of the element under the current cursor.
/// </summary>
[DefaultValue("")]
public String XNamespace {
  get {
    String retval = ipw61s.c(obj.ey());
    return retval;
  }
}

/// <summary>
/// Returns the parent element of the current cursor.
/// </summary>
[DefaultValue("")]
public String XParent {
  get {
    String retval = ipw61s.c(obj.eo());
    return retval;
  }
}

/// <summary>
/// An XML Path statement, resulting in events for specific items in the document.
/// </summary>
[DefaultValue("")]
public String XPath {
  get {
    String retval = ipw61s.c(obj.em());
    return retval;
  }
  set {
    try {
           // Setting XPath narrows which tokens raise the filtered events; the constructor starts
           // it as an empty string.
           obj.x(ipw61s.e(value));
    } catch (nsoftware.core.ipw61bn e) {
      throw new BribeNexXmlpException(e);
    }
  }
}

/// <summary>
/// The namespace prefix before the current element.
/// </summary>
[DefaultValue("")]
public String XPrefix {
  get {
    String retval = ipw61s.c(obj.e3());
    return retval;
  }
}

/// <summary>
/// The text or partial text under the cursor.
/// </summary>
[DefaultValue("")]
public String XText {
  get {
    String retval = ipw61s.c(obj.en());
    return retval;
  }
}

/// <summary>
/// Sets or retrieves a configuration setting.
/// </summary>
public String Config(String configurationString) {
  try {
    // The same method both sets and reads settings; the returned string comes from obj for either
    // use.
    return ipw61s.c(obj.bt(ipw61s.e(configurationString)));
  } catch (nsoftware.core.ipw61bn e) {
    throw new BribeNexXmlpException(e);
  }
}//Config

/// <summary>
/// Value of an attribute under the cursor.
/// </summary>
public String Attr(String attrName) {
  try {
    return ipw61s.c(obj.t(ipw61s.e(attrName)));
  } catch (nsoftware.core.ipw61bn e) {
    throw new BribeNexXmlpException(e);
  }
}//Attr

/// <summary>
/// Flushes all text in the buffered input.
/// </summary>

public void Flush() {
  try {
    obj.ei();
  } catch (nsoftware.core.ipw61bn e) {
    throw new BribeNexXmlpException(e);
  }

}//Flush

/// <summary>
/// Parses the specified text buffer.
/// </summary>

public void Input(String text) {
  // Input and ParseFile both feed the same parser state, so the cursor properties and counts
  // describe whatever was parsed most recently.
  try {
    obj.v(ipw61s.e(text));
  } catch (nsoftware.core.ipw61bn e) {
    throw new BribeNexXmlpException(e);
  }

}//Input

/// <summary>
/// Parses the specified file.
/// </summary>

public void ParseFile(String fileName) {
  try {
    obj.w(ipw61s.e(fileName));
  } catch (nsoftware.core.ipw61bn e) {
    throw new BribeNexXmlpException(e);
  }

}//ParseFile

/// <summary>
/// Resets the parser.
/// </summary>

public void Reset() {
  try {
    // Reset goes through the same exception wrapping as the other methods, so a failure surfaces
    // as BribeNexXmlpException.
    obj.e2();
  } catch (nsoftware.core.ipw61bn e) {
    throw new BribeNexXmlpException(e);
  }

}//Reset
#pragma warning restore 1591
#endregion //Managed Implementation
#region Licensing code

private static readonly Object licenseManagerLock = new Object();

#endregion Licensing code
}//Xmlp
}//namespace
