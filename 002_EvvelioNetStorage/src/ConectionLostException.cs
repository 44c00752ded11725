/*
 * Exception that FtpClient.CheckConnection throws when the FTP control connection stops answering,
 * after it resets the provider to Idle.
 */
using System;  

namespace Evvelio.Net.Storage
{  
    public class ConectionLostException : Exception
    {  
        public ConectionLostException() {}  

        public ConectionLostException(string exceptionMessage) 
            : base(exceptionMessage) 
        {}  

        public ConectionLostException(string exceptionMessage, Exception ex) 
            : base(exceptionMessage, ex) 
        {}  
    }  
}
