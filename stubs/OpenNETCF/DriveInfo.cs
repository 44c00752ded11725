// Stand-in for OpenNETCF.IO.DriveInfo: free space of the storage that holds a folder. The device
// names storages by folder ("Storage Card", "Flashdisk", "" for the root); here the folder is looked
// up under the file-system root and the free space of the mount that holds it is returned.
using System.IO;
using System.Linq;

namespace OpenNETCF.IO
{
    public class DriveInfo
    {
        private readonly string root;

        public DriveInfo(string path)
        {
            string p = (path ?? "").Replace('\\', '/').Trim('/');
            root = "/" + p;
            if (!Directory.Exists(root)) throw new DirectoryNotFoundException(root);
        }

        public long AvailableFreeSpace
        {
            get
            {
                string full = Path.GetFullPath(root);
                // The mount point that holds the folder is the longest one its path starts with.
                var mount = System.IO.DriveInfo.GetDrives()
                    .Where(d => d.IsReady && full.StartsWith(d.Name))
                    .OrderByDescending(d => d.Name.Length)
                    .First();
                return mount.AvailableFreeSpace;
            }
        }
    }
}
