// Stand-in for OpenNETCF.WindowsCE.Messaging (P2PMessageQueue, Message, ReadWriteResult): Windows CE's
// named point-to-point message queues. A queue is a folder named after the queue under the machine's temp
// folder (/tmp/pronto-p2p/<name>), shared by every process that opens the name; each message is a file in
// it, written under a temporary name and renamed when complete, read and removed oldest first. A reader
// watches the folder and raises DataOnQueueChanged while messages wait.
using System;
using System.IO;
using System.Linq;
using System.Threading;

namespace OpenNETCF.WindowsCE.Messaging
{
    public enum ReadWriteResult { Success = 0, BufferFail = 1, Timeout = 2, Disconnected = 3, InvalidHandle = 4 }

    public class Message
    {
        public Message() { }
        public Message(byte[] bytes) : this(bytes, false) { }
        public Message(byte[] bytes, bool isAlert) { MessageBytes = bytes; IsAlert = isAlert; }

        public byte[] MessageBytes { get; set; }
        public bool IsAlert { get; set; }
    }

    public class P2PMessageQueue : IDisposable
    {
        public const int InfiniteTimeout = -1;

        readonly string folder;
        readonly bool canRead;
        readonly int maxMessageLength;
        readonly int maxMessages;
        static int sequence;
        Thread watcher;
        volatile bool closed;

        public event EventHandler DataOnQueueChanged;

        public P2PMessageQueue(bool readAccess, string name, int maxMessageLength, int maxMessages)
        {
            canRead = readAccess;
            this.maxMessageLength = maxMessageLength;
            this.maxMessages = maxMessages;
            QueueName = name;
            folder = Path.Combine(Path.GetTempPath(), "pronto-p2p", name);
            Directory.CreateDirectory(folder);
            if (canRead)
            {
                // A queue is created empty; what is left from an earlier reader is gone.
                foreach (string f in Directory.GetFiles(folder)) try { File.Delete(f); } catch (IOException) { }
                watcher = new Thread(Watch) { IsBackground = true, Name = "P2PMessageQueue " + name };
                watcher.Start();
            }
        }

        public string QueueName { get; private set; }
        public bool CanRead { get { return canRead; } }
        public bool CanWrite { get { return !canRead; } }
        public int MaxMessageLength { get { return maxMessageLength; } }

        string[] Waiting()
        {
            try { return Directory.GetFiles(folder, "*.msg").OrderBy(f => Path.GetFileName(f), StringComparer.Ordinal).ToArray(); }
            catch (DirectoryNotFoundException) { return new string[0]; }
        }

        public int MessagesInQueueNow { get { return Waiting().Length; } }

        void Watch()
        {
            while (!closed)
            {
                if (Waiting().Length > 0)
                {
                    EventHandler h = DataOnQueueChanged;
                    if (h != null) h(this, EventArgs.Empty);
                }
                Thread.Sleep(20);
            }
        }

        public ReadWriteResult Send(Message message) { return Send(message, InfiniteTimeout); }

        /// <summary>Waits (up to timeout ms) while the queue holds its maximum of messages, then adds the message.</summary>
        public ReadWriteResult Send(Message message, int timeout)
        {
            if (closed) return ReadWriteResult.InvalidHandle;
            if (canRead) return ReadWriteResult.InvalidHandle;
            byte[] b = message.MessageBytes ?? new byte[0];
            if (maxMessageLength > 0 && b.Length > maxMessageLength) return ReadWriteResult.BufferFail;
            DateTime until = timeout < 0 ? DateTime.MaxValue : DateTime.UtcNow.AddMilliseconds(timeout);
            while (maxMessages > 0 && MessagesInQueueNow >= maxMessages)
            {
                if (closed) return ReadWriteResult.InvalidHandle;
                if (DateTime.UtcNow >= until) return ReadWriteResult.Timeout;
                Thread.Sleep(10);
            }
            string name = string.Format("{0:D20}-{1:D8}-{2:D8}", DateTime.UtcNow.Ticks,
                System.Diagnostics.Process.GetCurrentProcess().Id, Interlocked.Increment(ref sequence));
            string tmp = Path.Combine(folder, name + ".tmp");
            File.WriteAllBytes(tmp, b);
            File.Move(tmp, Path.Combine(folder, name + ".msg"));
            return ReadWriteResult.Success;
        }

        /// <summary>Takes the oldest message, waiting up to timeout ms for one.</summary>
        public ReadWriteResult Receive(Message message, int timeout)
        {
            if (closed || !canRead) return ReadWriteResult.InvalidHandle;
            DateTime until = timeout < 0 ? DateTime.MaxValue : DateTime.UtcNow.AddMilliseconds(timeout);
            while (true)
            {
                foreach (string f in Waiting())
                {
                    string taken = f + ".taken";
                    try { File.Move(f, taken); }
                    catch (IOException) { continue; }
                    catch (UnauthorizedAccessException) { continue; }
                    message.MessageBytes = File.ReadAllBytes(taken);
                    File.Delete(taken);
                    return ReadWriteResult.Success;
                }
                if (DateTime.UtcNow >= until) return ReadWriteResult.Timeout;
                Thread.Sleep(5);
            }
        }

        public ReadWriteResult Receive(Message message) { return Receive(message, InfiniteTimeout); }

        public void Close()
        {
            closed = true;
            if (watcher != null && watcher != Thread.CurrentThread) watcher.Join(1000);
            watcher = null;
        }

        public void Dispose() { Close(); }
    }
}
