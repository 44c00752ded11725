/*
 * Keeps two separate sets of byte-array key and value pairs in parallel lists, where a key and its
 * value share one index. e and b store into and look up the first set, and d and c the second.
 * Lookups scan in insertion order and return the value of the first key that ipw61j.i matches, or
 * null.
 */
namespace nsoftware.core
{
    // Two lookup tables mapping byte keys to byte values.
    internal class ipw61dm
    {
        private j2cs.ipw61o firstKeys = new j2cs.ipw61o();
        private j2cs.ipw61o firstValues = new j2cs.ipw61o();
        private j2cs.ipw61o secondKeys = new j2cs.ipw61o();
        private j2cs.ipw61o secondValues = new j2cs.ipw61o();

        // Returns the value stored for a matching key, or null.
        private static byte[] Find(byte[] key, j2cs.ipw61o keys, j2cs.ipw61o values)
        {
            for (int index = 0; index < keys.g(); index++)
            {
                if (ipw61j.i(key, (byte[])keys.b(index)))
                {
                    return (byte[])values.b(index);
                }
            }
            return null;
        }

        internal void e(byte[] key, byte[] value)
        {
            // Duplicates are kept, and the earlier entry wins in lookups.
            firstKeys.q(key);
            firstValues.q(value);
        }

        internal byte[] b(byte[] key)
        {
            return Find(key, firstKeys, firstValues);
        }

        internal void d(byte[] key, byte[] value)
        {
            secondKeys.q(key);
            secondValues.q(value);
        }

        internal byte[] c(byte[] key)
        {
            return Find(key, secondKeys, secondValues);
        }
    }
}
