/*
 * Enumerates FTP server kinds; an unset value defaults to Unknown (zero).
 */
namespace Evvelio.Net.Storage.Ftp
{
    enum FtpServerType
    {
        Unknown = 0,
        Unix,
        Windows
    }
}
