// Tests of 002_EvvelioNetStorage through its public factory, as Pronto's FTP tools use it:
// FTP against pyftpdlib on 127.0.0.1:2121 (started by .ci/ftp-servers.sh), Dropbox against the
// stand-in in stubs/DropboxService, started here on a free port.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using Evvelio.Net.Storage;
using Xunit;

namespace CsTests
{
    /// <summary>
    /// The FTP and Dropbox providers are driven through the same IStorageProvider calls, and every
    /// call goes through Run or Await, so each step has finished before the next one reads State or
    /// CurrentFolder.
    /// </summary>
    public class EvvelioNetStorageTests
    {
        /// <summary>
        /// These must match the FTP server that the tests expect to be running on the loopback
        /// address.
        /// </summary>
        private const string FtpServer = "127.0.0.1";
        private const int FtpPort = 2121;
        private const string FtpUser = "pronto";
        private const string FtpPassword = "pronto-ftp";

        /// <summary>
        /// Starts one request and pumps this thread's messages (the provider hands its events to
        /// the thread that made it) until it completes, fails or is canceled; returns the event's
        /// arguments (OperationErrorEventArgs for an error or a cancel).
        /// </summary>
        private static OperationEventArgs Await(IStorageProvider provider, Action request)
        {
            // One handler serves all three events, so whichever event fires first fills outcome
            // and ends the wait loop.
            OperationEventArgs outcome = null;
            OnOperation done = (s, a) => outcome = a;
            // The handlers are subscribed before request() runs, so an event raised while the
            // request is being started is still caught.
            provider.OperationComplete += done;
            provider.OperationError += done;
            provider.OperationCanceled += done;
            try
            {
                request();
                // There is a 30-second deadline; if no event arrives, outcome stays null and the
                // assertion below fails.
                var until = DateTime.UtcNow.AddSeconds(30);
                while (outcome == null && DateTime.UtcNow < until)
                {
                    // DoEvents runs the messages posted to this thread, which is where the
                    // provider's event handlers run; the 5 ms sleep keeps the loop from spinning.
                    Application.DoEvents();
                    Thread.Sleep(5);
                }
            }
            finally
            {
                // Unsubscribing in finally keeps handlers from earlier calls from piling up on a
                // provider that is used again in the same test.
                provider.OperationComplete -= done;
                provider.OperationError -= done;
                provider.OperationCanceled -= done;
            }
            Assert.NotNull(outcome);
            return outcome;
        }

        /// <summary>
        /// Run is Await that also fails the test on an error or cancel, using the operation and the
        /// event's text as the message; it returns the arguments so callers can cast them, as the
        /// share-link test does.
        /// </summary>
        private static OperationEventArgs Run(IStorageProvider provider, Action request)
        {
            var outcome = Await(provider, request);
            Assert.False(outcome is OperationErrorEventArgs, outcome.Operation + ": " + outcome);
            return outcome;
        }

        /// <summary>
        /// Single throws when no child, or more than one child, has this displayed name, so each
        /// lookup also checks that the name is unique in the listing.
        /// </summary>
        private static Entry Child(Entry folder, string name)
        {
            return folder.Children.Single(e => e.ToString() == name);
        }

        /// <summary>
        /// The "N" format gives 32 hex digits with no dashes, so each call makes a new empty
        /// folder; the caller deletes it.
        /// </summary>
        private static string TempFolder()
        {
            string path = Path.Combine(Path.GetTempPath(), "evvelio-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }

        [Fact]
        public void Ftp_folder_upload_list_rename_download_delete()
        {
            string local = TempFolder();
            string one = Path.Combine(local, "one.txt"), two = Path.Combine(local, "two.bin");
            File.WriteAllText(one, "first file\r\n");
            // 5000 bytes of (i * 7) truncated to a byte, for example i = 40 gives 280, which
            // becomes 24, so the transfer is checked with binary content rather than text.
            File.WriteAllBytes(two, Enumerable.Range(0, 5000).Select(i => (byte)(i * 7)).ToArray());
            // The remote folder gets a random name ("t" plus 8 hex digits), so runs sharing the
            // server's root do not collide.
            string folderName = "t" + Guid.NewGuid().ToString("N").Substring(0, 8);

            var ftp = StorageProviderFactory.GetProvider(StorageProviderType.FTP);
            Run(ftp, () => ftp.Connect(StorageProviderCredentialsFactory.GetFTPCredentials(FtpServer, FtpPort, FtpUser, FtpPassword)));
            Assert.Equal(StorageProviderState.Connected, ftp.State);
            Assert.True(ftp.CurrentFolder.IsRoot);

            Run(ftp, () => ftp.CreateFolder(folderName));
            // The new folder's Entry is looked up in the current listing, which ChangeFolder takes
            // as its argument.
            Run(ftp, () => ftp.ChangeFolder(Child(ftp.CurrentFolder, folderName)));
            Run(ftp, () => ftp.UploadFile(one));
            Run(ftp, () => ftp.UploadFile(two));
            // Refresh reloads the listing before checking it; this check expects the order one.txt
            // then two.bin.
            Run(ftp, () => ftp.Refresh());
            Assert.Equal(new[] { "one.txt", "two.bin" }, ftp.CurrentFolder.Children.Select(e => e.ToString()).ToArray());
            Assert.Equal(5000, Child(ftp.CurrentFolder, "two.bin").Size);

            Run(ftp, () => ftp.RenameEntry(Child(ftp.CurrentFolder, "two.bin"), "renamed.bin"));
            // After the rename the names are sorted, so the listing's order is not assumed here.
            Assert.Equal(new[] { "one.txt", "renamed.bin" }, ftp.CurrentFolder.Children.Select(e => e.ToString()).OrderBy(n => n).ToArray());

            string back = Path.Combine(local, "back");
            // The second argument is a local folder: the file arrives as back/renamed.bin, which
            // the next line reads.
            Run(ftp, () => ftp.DownloadFile(Child(ftp.CurrentFolder, "renamed.bin"), back));
            // The downloaded bytes are compared with the original file, not with a copy.
            Assert.Equal(File.ReadAllBytes(two), File.ReadAllBytes(Path.Combine(back, "renamed.bin")));

            Run(ftp, () => ftp.DeleteEntry(Child(ftp.CurrentFolder, "one.txt")));
            Run(ftp, () => ftp.DeleteEntry(Child(ftp.CurrentFolder, "renamed.bin")));
            Run(ftp, () => ftp.Refresh());
            Assert.Empty(ftp.CurrentFolder.Children);

            // The folder is removed from its parent's listing, so the test first returns to the
            // root, after both files inside it are gone.
            Run(ftp, () => ftp.JumpToParent());
            Run(ftp, () => ftp.DeleteEntry(Child(ftp.CurrentFolder, folderName)));
            ftp.Disconnect();
            Directory.Delete(local, true);
        }

        /// <summary>
        /// Await is used instead of Run because an error is the expected outcome here.
        /// </summary>
        [Fact]
        public void Ftp_wrong_password_is_refused_with_its_message()
        {
            var ftp = StorageProviderFactory.GetProvider(StorageProviderType.FTP);
            var refused = Assert.IsType<OperationErrorEventArgs>(Await(ftp, () =>
                ftp.Connect(StorageProviderCredentialsFactory.GetFTPCredentials(FtpServer, FtpPort, FtpUser, "wrong"))));
            Assert.Equal(Operation.Connect, refused.Operation);
            Assert.Equal(Error.NotLoggedIn, refused.Error);
            // The message has to carry the server's 530 reply code.
            Assert.StartsWith("Authentication failed. Response: ID: 530", refused.Message);
            // After a refused login the provider falls back to Idle rather than staying in a
            // connecting state.
            Assert.Equal(StorageProviderState.Idle, ftp.State);
        }

        [Fact]
        public void Ftp_listing_lines_give_folders_recent_hours_and_large_sizes()
        {
            // FtpEntry's static parsers are reached by reflection; both take the line and the
            // parent path "/", and FromWindowsLine takes one more flag.
            Type ftpEntry = typeof(IStorageProvider).Assembly.GetType("Evvelio.Net.Storage.Ftp.FtpEntry");
            Func<string, Entry> unix = line => (Entry)ftpEntry.GetMethod("FromUnixLine").Invoke(null, new object[] { line, "/" });
            Func<string, Entry> windows = line => (Entry)ftpEntry.GetMethod("FromWindowsLine").Invoke(null, new object[] { line, "/", false });

            // A Unix listing line for a recent file shows the time but no year, so the parser has
            // to supply the year. Seconds are cut off because the line only has minutes; for
            // example, at 01:00 on 1 January "two hours ago" falls in the previous year.
            DateTime recent = DateTime.Now.AddHours(-2);
            recent = new DateTime(recent.Year, recent.Month, recent.Day, recent.Hour, recent.Minute, 0);
            // 3221225472 is 3 × 2^30, above Int32.MaxValue (2147483647), so Size must keep it as a
            // long.
            Entry file = unix("-rw-r--r--   1 user group 3221225472 " + recent.ToString("MMM d HH:mm", CultureInfo.InvariantCulture) + " big.iso");
            Assert.Equal(recent, file.Date);
            Assert.Equal(3221225472L, file.Size);

            // Folder or file is decided here from the leading 'd' or '-' of the line.
            Assert.True(windows("drwxr-xr-x   1 owner    group               0 Sep 26 15:40 folder").IsFolder);
            Assert.False(windows("-rwxr-xr-x   1 owner    group             128 Sep 26 15:40 file.txt").IsFolder);
        }

        [Fact]
        public void Dropbox_refused_token_leaves_it_idle_and_large_and_accented_files_are_listed()
        {
            string account = TempFolder();
            using (var big = File.Create(Path.Combine(account, "big.iso")))
                big.SetLength(3L << 30);
            File.WriteAllText(Path.Combine(account, "Grüße.txt"), "hallo");

            // Binding port 0 lets the OS pick a free port; the listener is stopped so the Dropbox
            // server can bind that same port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            using (var server = new DropboxService.DropboxServer(port, account, "test-token"))
            {
                // This is set before the provider is created; the test relies on the provider
                // taking its API address from this variable.
                Environment.SetEnvironmentVariable("DROPBOX_API_V2", server.BaseAddress);
                var dropbox = StorageProviderFactory.GetProvider(StorageProviderType.Dropbox);
                // The same provider instance is first refused with a wrong token and then connects
                // with the right one, which shows a refusal leaves it usable.
                Assert.IsType<OperationErrorEventArgs>(Await(dropbox, () => dropbox.Connect(StorageProviderCredentialsFactory.GetDropboxCredentials("key", "secret", "wrong", CultureInfo.InvariantCulture))));
                Assert.Equal(StorageProviderState.Idle, dropbox.State);

                Run(dropbox, () => dropbox.Connect(StorageProviderCredentialsFactory.GetDropboxCredentials("key", "secret", "test-token", CultureInfo.InvariantCulture)));
                // This checks that a size above the Int32 range survives the listing.
                Assert.Equal(3L << 30, Child(dropbox.CurrentFolder, "big.iso").Size);
                // The path is the name from the account root with a leading slash, and the
                // non-ASCII letters are kept.
                Assert.Equal("/Grüße.txt", Child(dropbox.CurrentFolder, "Grüße.txt").Path);
            }
            Directory.Delete(account, true);
        }

        [Fact]
        public void Dropbox_browse_upload_and_share_link()
        {
            string account = TempFolder(), local = TempFolder();
            Directory.CreateDirectory(Path.Combine(account, "Docs"));
            File.WriteAllText(Path.Combine(account, "readme.txt"), "hello");
            string upload = Path.Combine(local, "notes.txt");
            File.WriteAllText(upload, "braille notes");

            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            using (var server = new DropboxService.DropboxServer(port, account, "test-token"))
            {
                Environment.SetEnvironmentVariable("DROPBOX_API_V2", server.BaseAddress);
                var dropbox = StorageProviderFactory.GetProvider(StorageProviderType.Dropbox);
                Run(dropbox, () => dropbox.Connect(StorageProviderCredentialsFactory.GetDropboxCredentials("key", "secret", "test-token", CultureInfo.InvariantCulture)));
                // The root listing is expected in the order Docs then readme.txt.
                Assert.Equal(new[] { "Docs", "readme.txt" }, dropbox.CurrentFolder.Children.Select(e => e.ToString()).ToArray());

                Run(dropbox, () => dropbox.ChangeFolder(Child(dropbox.CurrentFolder, "Docs")));
                Assert.Equal("/Docs", dropbox.CurrentFolder.Path);
                Run(dropbox, () => dropbox.UploadFile(upload));
                // The upload goes into the current folder (Docs), which is checked directly in the
                // account folder on disk.
                Assert.Equal("braille notes", File.ReadAllText(Path.Combine(account, "Docs", "notes.txt")));
                Run(dropbox, () => dropbox.Refresh());
                // Refresh has to keep the provider in /Docs rather than returning to the root.
                Assert.Equal("/Docs", dropbox.CurrentFolder.Path);
                // 13 is the byte length of "braille notes" (7 + 1 + 5 ASCII characters).
                Assert.Equal(13, Child(dropbox.CurrentFolder, "notes.txt").Size);

                // Run returns the base OperationEventArgs; a share reports its URL in
                // OperationUrlEventArgs.
                var shared = (OperationUrlEventArgs)Run(dropbox, () => dropbox.ShareLink(Child(dropbox.CurrentFolder, "notes.txt")));
                Assert.Equal(Operation.Share, shared.Operation);
                // The link has to point at the server that answered, under its /s/ path.
                Assert.StartsWith(server.BaseAddress + "/s/", shared.Url);
                Assert.Contains("/notes.txt", shared.Url);
            }
            // The folders are deleted after the using block has disposed the server.
            Directory.Delete(account, true);
            Directory.Delete(local, true);
        }
    }
}
