/*
 * Turns a parenthesized filter held as bytes into a tree of ipw61d9 nodes, parsing on the first
 * call to d() and keeping the result in root. Parse checks the opening '(' and then reads either a
 * '&', '|' or '!' followed by child groups, or a single attribute operation handled by
 * ParseOperation. For each child group, NextComponent walks past one balanced group and returns a
 * new ipw61af over the same byte array, positioned at that group, whose own d() parses it
 * recursively. Malformed input, including running off the end of the array, surfaces as an ipw61cv
 * with code 335.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  class ipw61af {
    // Private members
    private byte[] filter;
    /// <summary>
    /// Read cursor into filter, moved forward by NextComponent and ParseOperation, so each parsing
    /// step starts where the previous one stopped.
    /// </summary>
    private int offset;
    /// <summary>
    /// Holds the parse result; null means Parse has not run yet.
    /// </summary>
    private ipw61d9 root = null;

    // Constructor
    internal ipw61af(byte[] f, int o) {
      filter = f;
      offset = o;
    }

    /*************************************************************************/
    /* NextComponent - returns the next component found within parentheses,  */
    /* or null when no component starts at the current position.             */
    /*************************************************************************/
    private ipw61af NextComponent() {
      int nest = 0;
      int start = offset;
      // A byte other than '(' here, such as the ')' that closes an '&' group, ends the caller's
      // loop over children.
      if (filter[offset] != '(') {
        return null;
      }
      while( offset < filter.Length ) {
        byte c = filter[offset++];
        if (c == '\\') {
          // Steps over the escaped byte so that an escaped parenthesis does not change the nesting
          // count.
          offset++;
        } else if ( c == '(' ) {
          nest++;
        } else if ( c == ')' ) {
          nest--;
        }
        // For "(a=1)(b=2)" this fires at the first ')', which leaves offset on the second '(' and
        // returns a child positioned at the first group's '('.
        if (nest == 0) {
          return new ipw61af(filter, start);
        }
      }
            
      // Unbalanced parentheses
      throw new ipw61cv(335);
    }

    /*************************************************************************/
    /* ParseOperation - returns ipw61d9 structure with  filter information.  */
    /* '\' is the escape char.                                               */
    /*************************************************************************/
    private ipw61d9 ParseOperation() {
      int start = offset;
      int type = 0;
      ipw61d9 ret = new ipw61d9();
      ipw61d9 o = null;
      try {
        // save the attribute
        while (filter[offset] != '=') {
          offset++;
        }
        // The byte before '=' picks the operator: for "cn>=5", offset stops at index 3, filter[2]
        // is '>', so type is 165 and endx 2 keeps "cn" as the attribute.
        switch((char)filter[offset-1]) {
          case '~': 
            type = 168;
            break;
          case '>':
            type = 165;
            break;
          case '<':
            type = 166;
            break;
          case '=':
            break;
        }
        int endx = ( (int)type == 0 ) ? offset : offset-1;
        byte[] attr_byte = new byte[endx-start];
        ipw61v.b(filter, start, attr_byte, 0, endx-start);
        ret.aw(attr_byte);
        offset++;

        /* save the filter value */
        ipw61e sb = new ipw61e();
        // Reads value bytes up to ')'; type tracks the state: 0 means nothing read yet, 135 means
        // only a leading '*', 163 means plain text, and 164 means substring pieces are being
        // collected in o.
        for (;;) {
          byte c = filter[offset++];
          switch((char)c) {
            case '*': {
              switch((int)type) {
                  case 0: 
                    type = 135; 
                  break;
                  case 135 : 
                      type = 164;
                      break;
                  case 163 : 
                      // Text before the first '*' becomes the piece tagged 128, text between stars
                      // is tagged 129, and text after the last star is tagged 130 when the ')'
                      // arrives.
                      type = 164;
                      /* We have a substring with an initial string, so save it */
                      o = new ipw61d9();
                      o.ab(sb.d(), 128);
                      break;
                  case 164 :
                      /* Save the substring */
                      byte[] l = sb.d();
                      if (l.Length > 0) {
                          o.ab(l, 129);
                      }
                      break;
                  // A '*' in a value that follows '~=', '>=' or '<=' is rejected.
                  default :
                      throw new ipw61cv(335);
              }
              sb = new ipw61e();
              break;
            }
            case ')' : {
              switch((int)type) {
                  // A value of just '*' returns a new node holding the attribute under type 135
                  // instead of ret.
                  case 135 : 
                    ipw61d9 pp = new ipw61d9();
                    pp.ab(attr_byte, type);
                    return pp;
                  case 164 : 
                    // For "cn=ab*cd*ef", o ends up holding "ab"/128, "cd"/129 and "ef"/130 before
                    // o.u() and ret.ax.
                    byte[] l = sb.d();
                    if (l.Length > 0) {
                        o.ab(l, 130);
                    }
                    o.u();
                    ret.ax(o.l());
                    break;
                  case 163 : 
                  case 165 : 
                  case 166 : 
                  case 168 : 
                    ret.aw(sb.d());
                    break;
                  case 167 : 
                      break;
              }
              ret.@as(type);
              return ret;
            }
            default: {
              switch((int)type) {
                case 0 : type = 163; break;
                case 135 : 
                  type = 164;
                  o = new ipw61d9();
                  break;
              }
              // A backslash makes the next byte literal, so '*' or ')' can appear inside a value.
              if (c == '\\') {
                  c = filter[offset++];
              }
              sb.c(c);
              break;
            }
          }

        }
      } catch (System.Exception) {
          // Any exception, including an index error when '=' or ')' is missing, becomes code 335.
          throw new ipw61cv(335);
      }
    }

    // Determine the operation and return the filter
    private void Parse() {
      try {
        if (filter[offset++] != '(') {
          throw new ipw61cv(335);
        }
        root = new ipw61d9();
        int op;
        switch((char)filter[offset])
        {
          case '&':
            op = 160;
            offset++;
            // Each child is parsed by its own d() before it is added, and the loop stops at the
            // first byte that is not '('.
            for (ipw61af o = NextComponent(); o != null; o = NextComponent())
              root.az(o.d());
            root.@as(op);
            return;
            case '|':
              op = 161;
              offset++;
              for (ipw61af o = NextComponent(); o != null; o = NextComponent())
                root.az(o.d());
              root.@as(op);
              return;
            case '!':
              op = 162;
              offset++;
              for (ipw61af o = NextComponent(); o != null; o = NextComponent())
                root.az(o.d());
              root.@as(op);
              return;
            default:
              // A simple operation becomes the only child of root, and root's type is not set on
              // this path.
              root.az(ParseOperation());
              return;
        }
      } catch (System.Exception) {
          throw new ipw61cv(335);
      }
    }

    /// <summary>
    /// Parses on the first call only; later calls return the same root.
    /// </summary>
    internal ipw61d9 d() {
      if (root == null) Parse();
      return root;
    }

  }
}
