// Namespace that the files in this folder import; none of its members is used.
namespace nsoftware.Sys.Internal.Private.SecureStringUtils {
}
