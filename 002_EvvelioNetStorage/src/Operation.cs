/*
 * Declares two enums: Operation names the actions a storage provider runs, and Error names the
 * failure causes that can go with them. Both give zero to their "nothing" member.
 */
namespace Evvelio.Net.Storage
{
    /// <summary>
    /// The different operations that can be run on the storage provider
    /// Operations are used to associate their success/failure with a particular action
    /// </summary>
    public enum Operation
    {
        /// <summary>
        /// Zero is the default for any unassigned Operation value, so an unset field reads as None.
        /// </summary>
        None = 0,
        Connect,
        CreateFolder,
        ChangeFolder,
        RefreshFolder,
        CopyEntry,
        DeleteEntry,
        MoveEntry,
        RenameEntry,
        Download,
        Upload,
        Share,
        CanceledByUser
    }

    #region Errors thrown by the FTP Provider
    public enum Error
    {
        /// <summary>
        /// As default(Error), NoError is what an uninitialized Error value holds.
        /// </summary>
        NoError = 0,
        ToManyFiles,
        BadTokenType,
        DirectoryNotChanged,
        AlreadyExists,
        PathNotFound,
        UserOverQuota,
        InternalError,
        ServiceShuttingDown,
        OpenDataConnectionFailed,
        TransferAborted,
        InvalidUsernameOrPassword,
        HostNotAvailable,
        FileActionNotTaken,
        ActionAborted,
        NotEnoughSpace,
        BadCommand,
        NotLoggedIn,
        FileUnavailable,
        PageTypeUnknown,
        FilenameNotAllowed,
        /// <summary>
        /// Explicit 21 equals the implicit value after FilenameNotAllowed (20), so the numbering
        /// has no gap. Later members continue from it, ending with Timeout at 28.
        /// </summary>
        BadRequest = 21,
        Unauthorized,
        Forbidden,
        NotFound,
        MethodNotAllowed,
        ProxyAuthenticationRequired,
        RequestUriTooLong,
        Timeout
    }
    #endregion
}
