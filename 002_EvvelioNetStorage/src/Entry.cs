/*
 * Base node of a storage tree shared by the providers: it holds kind, size, date and path, plus an
 * ordered child list that is null until contents are loaded. AddChild keeps folders before files
 * and each group sorted by path ignoring case, skips exact duplicates, and sets the child's
 * Parent. SetContents creates the list if needed before adding, while AddChild, RemoveChild and
 * RemoveAll expect the list to exist already.
 */
namespace Evvelio.Net.Storage
{
    using System;
    using System.Collections.Generic;
    using System.IO;

    public class Entry
    {
        /// <summary>
        /// Null means the contents are not loaded; an empty list means they are loaded but hold no
        /// items.
        /// </summary>
        protected List<Entry> children;

        internal Entry(bool isRoot)
        {
            IsRoot = isRoot;
        }

        internal Entry()
            : this(false)
        {
        }

        //the parent entry
        public Entry Parent { get; private set; }

        public IEnumerable<Entry> Children
        {
            get
            {
                return children;
            }
        }

        public bool IsRoot { get; private set; }

        public bool IsFolder { get; protected set; }

        public long Size { get; protected set; }

        public DateTime? Date { get; protected set; }

        public virtual string Path { get; protected set; }

        internal void RemoveChild(Entry entry)
        {
            if (entry == null)
            {
                throw new ArgumentNullException("entry is null.");
            }
            children.Remove(entry);
        }

        public bool Loaded
        {
            get { return children != null; }
        }

        internal void RemoveAll()
        {
            children.Clear();
        }

        /// <summary>
        /// Scans for the insert point. Adding a folder stops before the first file, and adding a
        /// file skips past all folders. Within the same kind, the scan stops before the first path
        /// that sorts after the new one ignoring case. Example: with [A/, c.txt], adding folder B
        /// passes A/, stops at c.txt, and gives [A/, B/, c.txt].
        /// </summary>
        internal void AddChild(Entry entry)
        {
            if (entry == null)
            {
                throw new ArgumentNullException("entry is null.");
            }

            int insertIndex = 0;
            for (int index = 0; index < children.Count; index++, insertIndex++)
            {
                // Insert folders before files.
                if (entry.IsFolder && !children[index].IsFolder)
                {
                    break;
                }

                if ((entry.IsFolder && children[index].IsFolder) ||
                    (!entry.IsFolder && !children[index].IsFolder))
                {
                    // The duplicate test is case-sensitive, so "a.txt" and "A.txt" can both be
                    // kept.
                    if (String.Compare(children[index].Path, entry.Path) == 0)
                    {
                        // Entry already exists
                        return;
                    }

                    // Sort folders and files by ASCII value 
                    if (String.Compare(children[index].Path, entry.Path, true) > 0)
                    {
                        break;
                    }
                }
            }

            entry.Parent = this;
            // insertIndex equals Count when the scan ran to the end, so the entry is appended.
            if (insertIndex > children.Count - 1)
            {
                children.Add(entry);
            }
            else
            {
                children.Insert(insertIndex, entry);
            }
        }

        internal void SetContents(IEnumerable<Entry> contents)
        {
            if (children == null)
            {
                children = new List<Entry>();
            }

            foreach (var entry in contents)
            {
                AddChild(entry);
            }
        }

        public override string ToString()
        {
            // Roots show their whole path; other entries show only the last path segment.
            return this.IsRoot ? this.Path : System.IO.Path.GetFileName(this.Path);
        }
    }
}
