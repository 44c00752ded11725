/*
 * Builds a file-system entry from a Dropbox JSON reply that has already been parsed into a
 * Hashtable. The keys present pick the layout: a folder listing with "entries", a copy/move reply
 * wrapping "metadata", a single item tagged with ".tag", or bare metadata. A second constructor
 * reads the older reply shape with is_dir, path, root, bytes, modified and contents. Both
 * constructors build child entries recursively through the two-argument constructor and add them
 * with AddChild, which keeps them sorted and sets their Parent. Dates come from ParseDate, which
 * reads fixed character positions and yields null on anything it cannot read.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Evvelio.Net.Storage.Dropbox
{
    using System.Globalization;
    [Serializable]
    class DropboxEntry : Entry
    {
        CultureInfo culture;
        /// <summary>
        /// Constructor for the default standard rest JSON
        /// </summary>
        internal DropboxEntry(Hashtable metadata, CultureInfo culture) : this(metadata, culture, false, "dropbox") { }

        /// <summary>
        /// The key checks run in order, so a reply holding both "entries" and ".tag" is treated as
        /// a listing. A listing's own Path, Size and Date stay at their defaults, and only its
        /// children carry data.
        /// </summary>
        internal DropboxEntry(Hashtable metadata, CultureInfo culture, bool isRoot, string root) : base(isRoot)
        {
            if (metadata == null)
            {
                throw new ArgumentNullException("metadata is null");
            }
            this.culture = culture;

            if (metadata.Contains("entries"))
            {
                // a folder listing
                ArrayList entries = metadata["entries"] as ArrayList;
                children = new List<Entry>();
                IsFolder = true;

                foreach (object item in entries)
                {
                    // Children get Root "dropbox" and IsRoot false from the two-argument
                    // constructor, whatever root this call was given.
                    DropboxEntry childEntry = new DropboxEntry(item as Hashtable, culture);
                    AddChild(childEntry);
                }
            }
            else if (metadata.Contains("metadata"))
            {
                // a copy/move response
                metadata = metadata["metadata"] as Hashtable;
                // A nested metadata without ".tag" counts as a folder.
                IsFolder = metadata[".tag"] != null ? metadata[".tag"].Equals("folder") : true;
                Path = metadata["path_display"] as string;
                Size = 0;
                // The copy/move reply is not read for a date, so the local time of parsing is
                // used.
                Date = DateTime.Now;
                Root = string.IsNullOrEmpty(root) ? "" : root;
            }
            else if (metadata.Contains(".tag"))
            {
                string itemType = metadata[".tag"] as string;
                // Any tag other than "folder", such as "file", is treated as a file.
                IsFolder = itemType.Equals("folder");
                Path = metadata["path_display"] as string;
                // A missing size converts to 0, so folders get 0. A size beyond Int32 is read
                // as a 64-bit value.
                Size = Convert.ToInt64(metadata["size"]);
                Date = ParseDate(metadata["client_modified"] as string);
                Root = string.IsNullOrEmpty(root) ? "" : root;
            }
            else
            {
                // assume it's just the standard metadata
                IsFolder = false;
                Path = metadata["path_display"] as string;
                Size = Convert.ToInt32(metadata["size"]);
                // This fallback reads server_modified, whereas the tagged branch reads
                // client_modified.
                Date = ParseDate(metadata["server_modified"] as string);
                Root = "";
            }
        }
        /// <summary>
        /// Constructor for the 1.0 REST API
        /// </summary>
        internal DropboxEntry(Hashtable metadata, CultureInfo culture, bool isRoot) : base(isRoot)
        {
            this.culture = culture;

            if (metadata == null)
            {
                throw new ArgumentNullException("metadata is null");
            }

            // Children stays null, so Loaded is false, unless this is a folder whose reply
            // includes a contents list.
            children = null;

            // Through the Convert calls, a missing "is_dir" becomes false and a missing "bytes"
            // becomes 0.
            IsFolder = Convert.ToBoolean(metadata["is_dir"]);
            Path = metadata["path"] as string;
            Root = metadata["root"] as string;

            Size = Convert.ToInt64(metadata["bytes"]);
            Date = ParseDate(metadata["modified"] as string);

            if (IsFolder)
            {
                ArrayList contentsList = metadata["contents"] as ArrayList;
                if (contentsList != null)
                {
                    children = new List<Entry>();

                    foreach (object item in contentsList)
                    {
                        // Each child is read by the two-argument constructor, so its Hashtable is
                        // expected in the .tag/path_display shape rather than this constructor's
                        // shape.
                        DropboxEntry childEntry = new DropboxEntry(item as Hashtable, culture);

                        AddChild(childEntry);
                    }
                }
            }
        }
        /// <summary>
        /// Reads the digits at fixed offsets of a "yyyy-MM-ddTHH:mm:ss" text:
        /// "2012-11-02T04:23:36Z" gives 2012, 11, 2, 4, 23, 36. Any trailing zone marker is
        /// ignored, and the result has an unspecified DateTimeKind. Text that is too short, is not
        /// numeric at those offsets or is out of range makes a call throw, and the method returns
        /// null.
        /// </summary>
        DateTime? ParseDate(string modifiedDate)
        {

            //Thu, 08 Dec 2011 20:43:37 +0000
            //2012-11-02T04:23:36Z

            DateTime? dt = null;

            if (modifiedDate == null) return null;
            try
            {
                int year = Convert.ToInt32(modifiedDate.Substring(0, 4));
                int month = Convert.ToInt32(modifiedDate.Substring(5, 2));
                int day = Convert.ToInt32(modifiedDate.Substring(8, 2));
                int hour = Convert.ToInt32(modifiedDate.Substring(11, 2));
                int minute = Convert.ToInt32(modifiedDate.Substring(14, 2));
                int second = Convert.ToInt32(modifiedDate.Substring(17, 2));

                dt = new DateTime(year, month, day, hour, minute, second);
            }
            catch (Exception) { return null; }
            return dt;
        }
        /// <summary>
        /// The newer constructor's item branches set this to "" or the given root name, and the
        /// older constructor takes it from the reply's "root" key. A folder listing leaves it null.
        /// </summary>
        public string Root { get; protected set; }
    }

}
