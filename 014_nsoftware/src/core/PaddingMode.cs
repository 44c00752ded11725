/*
 * Names three padding choices numbered from 1, so default value 0 matches no member.
 */
namespace nsoftware.core
{
	#pragma warning disable 1591
    public enum PaddingMode
    {
        None = 1,
        PKCS7 = 2,
        Zeros = 3
    };
}
