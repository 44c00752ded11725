/*
 * Creates a storage client for a provider type and lists the available types. GetProvider returns
 * a new FtpClient or DropboxClient on each call and throws ArgumentException for any other value.
 * EnumProviders steps through every integer strictly between NONE and LAST, so each value in that
 * range is listed whether or not a named member has it.
 */
namespace Evvelio.Net.Storage
{
    using System;
    using System.Collections.Generic;
    using Evvelio.Net.Storage.Ftp;
    using Evvelio.Net.Storage.Dropbox;

    public static class StorageProviderFactory
    {
        public static IStorageProvider GetProvider(StorageProviderType provider)
        {
            switch (provider)
            {
                case StorageProviderType.FTP:
                    {
                        return new FtpClient();
                    }
                case StorageProviderType.Dropbox:
                    {
                        return new DropboxClient();
                    }
                default:
                    {
                        throw new ArgumentException("Provider is not supported");
                    }
            }
        }

        public static IEnumerable<StorageProviderType> EnumProviders()
        {
            var list = new List<StorageProviderType>();

            var provider = StorageProviderType.NONE;
            while (++provider < StorageProviderType.LAST)
            {
                list.Add(provider);
            }

            return list;
        }

    }
}
