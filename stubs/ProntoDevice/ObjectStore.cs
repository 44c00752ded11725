// Stand-in for the Windows CE object store's databases (the PIM databases: calendar, contacts, notes) and for
// backing them up into a database volume file and restoring them from it (ProntoLib.Utilities.BackupDatabaseByID /
// RestoreDatabaseByID). Like the device's RAM object store, the databases live as long as the program runs.
// A database is a list of records (serializable objects, e.g. the PocketOutlook stand-in's items); a backup file
// holds several databases by name, so one file can take the calendar, the contacts and the notes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace ProntoDevice
{
    public static class ObjectStore
    {
        static readonly Dictionary<string, List<object>> databases = new Dictionary<string, List<object>>();

        /// <summary>The records of a database (created empty on first use); callers lock it while they change it.</summary>
        public static List<object> Database(string name)
        {
            lock (databases)
            {
                List<object> db;
                if (!databases.TryGetValue(name, out db)) databases[name] = db = new List<object>();
                return db;
            }
        }

        /// <summary>Raised after a restore replaced the records of a database.</summary>
        public static event Action<string> Restored;

        /// <summary>Writes the database into the volume file, keeping the other databases the file already holds.</summary>
        public static void Backup(string name, string file)
        {
            Dictionary<string, List<object>> volume = Read(file) ?? new Dictionary<string, List<object>>();
            List<object> db = Database(name);
            lock (db) volume[name] = new List<object>(db);
            using (var fs = new FileStream(file, FileMode.Create, FileAccess.Write))
                new BinaryFormatter().Serialize(fs, volume);
        }

        /// <summary>Replaces the database by the one the volume file holds; false when the file holds none of that name.</summary>
        public static bool Restore(string name, string file)
        {
            Dictionary<string, List<object>> volume = Read(file);
            List<object> saved;
            if (volume == null || !volume.TryGetValue(name, out saved)) return false;
            List<object> db = Database(name);
            lock (db) { db.Clear(); db.AddRange(saved); }
            Restored?.Invoke(name);
            return true;
        }

        static Dictionary<string, List<object>> Read(string file)
        {
            if (!File.Exists(file) || new FileInfo(file).Length == 0) return null;
            using (var fs = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read))
                return new BinaryFormatter().Deserialize(fs) as Dictionary<string, List<object>>;
        }
    }
}
