/*
 * Argument guards used before storage operations. Each throws ArgumentNullException for a null
 * entry and ArgumentException when the entry is the wrong kind, and returns quietly otherwise.
 */
namespace Evvelio.Net.Storage
{
    using System;

    internal class FileSystemUtils
    {
        public static void AssertEntryIsFolder(Entry entry)
        {
            if (entry == null)
            {
                throw new ArgumentNullException("entry is null");
            }

            if (!entry.IsFolder)
            {
                throw new ArgumentException("entry is not a folder");
            }
        }

        public static void AssertEntryIsFile(Entry entry)
        {
            if (entry == null)
            {
                throw new ArgumentNullException("entry is null");
            }

            if (entry.IsFolder)
            {
                throw new ArgumentException("entry is a folder");
            }
        }

        public static void AssertEntryIsNotRoot(Entry entry)
        {
            if (entry == null)
            {
                throw new ArgumentNullException("entry is null");
            }

            // Only an entry that is both a folder and the root is rejected; a root flagged as a
            // file passes.
            if (entry.IsFolder && entry.IsRoot)
            {
                throw new ArgumentException("entry is root");
            }
        }
    }
}
