// Stand-in for btdrt.dll, the Windows CE Bluetooth stack calls ProntoLib makes. This device has no
// Bluetooth module: every call fails with ERROR_SERVICE_NOT_ACTIVE, as the stack does while it is down.
using System;
using System.Text;

namespace ProntoDevice
{
    public class Btdrt
    {
        protected Btdrt() { }
        const int ERROR_SERVICE_NOT_ACTIVE = 1062;

        public static int BthReadLocalAddr(ref long address) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthRevokeLinkKey(ref long address) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthRevokePIN(ref long address) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthRemoteNameQuery(ref long address, int cch, ref int required, StringBuilder name) { required = 0; return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthGetLinkKey(ref long address, byte[] key) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthSetLinkKey(ref long address, byte[] key) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthSetPIN(ref long address, int length, byte[] pin) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthAnswerPairRequest(ref long address, int length, byte[] pin) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthRefusePINRequest(ref long address) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthPerformInquiry(int lap, int length, int responses, int bufferCount, ref int found, IntPtr buffer) { found = 0; return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthCancelInquiry() { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthReadScanEnableMask(ref byte mask) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthWriteScanEnableMask(byte mask) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthReadCOD(ref int cod) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthWriteCOD(int cod) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthCreateACLConnection(ref long address, ref short handle) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthAuthenticate(ref long address) { return ERROR_SERVICE_NOT_ACTIVE; }
        public static int BthCloseConnection(short handle) { return ERROR_SERVICE_NOT_ACTIVE; }
    }
}
