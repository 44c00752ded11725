/*
 * Reads the message size from a POP LIST reply for a single message, then hands the reply to the
 * base parser. Example: "+OK 3 1200" splits into three fields and gives Size 1200.
 */
using System;
using System.Linq;
using Evvelio.Util;

namespace Evvelio.Net.Mail.POP
{
    /// -------------------------------------------------------
    /// 
    /// Member Vars
    /// 
    /// ------------------------------------------------------- 


    #region Class: LISTParser

    internal class LISTParser : ResponseParser
    {
        #region Members

        private int size;
        #endregion

        public LISTParser()
        {
        }

        public int Size { get { return size; } }

    


        internal override bool ParseResponse(Response response)
        {
            // Split() with no arguments splits on whitespace, and Trim first removes the line
            // ending.
            string[] parsedMessage = response.Message.Trim().Split();

            // Any other field count, or a third field that is not an integer, is reported. It
            // becomes a command error when the first field contains ERR and unexpected data
            // otherwise.
            if (parsedMessage.Length != 3 || !Tools.ToInt(parsedMessage[2], out this.size))
            {
                if(parsedMessage[0].Contains("ERR"))
                    ThrowHelper.Command("Unknown LIST response from server.", null);
                else
                    ThrowHelper.Unexpected("Garbage Data. Probably the account is not standard compatible. Response is: " + response.Message, null);
        
            }
            
            return base.ParseResponse(response);
        }

        #endregion
    }
}
