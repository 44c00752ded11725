/*
 * An error type that builds the message text for codes 168 and 170 to 174, the codes the SOAP
 * class raises, on first request and caches it; any other code takes the base class message.
 */
namespace nsoftware.core {
using nsoftware.core.j2cs;

internal class ipw61d0 : ipw61bn {
  internal ipw61d0(int code): base(code, null) { }

  /// <summary>
  /// om caches the text, so the switch runs only while om is null. Code 170 covers both namespace
  /// and parameter index errors.
  /// </summary>
  public override ipw61s da() {
    if (om == null) {
      switch (ol) {
        
        case 168: 
          om = ipw61s.e("Busy performing current operation.");
          break;
          
        case 170: 
          om = ipw61s.e("Invalid namespace index (out of range).");
          break;
          
        case 171: 
          om = ipw61s.e("No method name. Please specify a valid MethodName.");
          break;
          
        case 172: 
          om = ipw61s.e("No method URI. Please specify a valid MethodURI.");
          break;
          
        case 173: 
          om = ipw61s.e("SOAP Fault. See the FaultCode or FaultString property for details.");
          break;
          
        case 174: 
          om = ipw61s.e("The requested parameter was not found.");
          break;
          
        default: 
          base.da();
          break;
          
      }
    }
    ipw61s result = om;
    return result;
  }
}
}
