// Stand-in for InTheHand.WindowsMobile.PocketOutlook (the Pocket Outlook object model of Windows Mobile):
// the members Pronto's Applications/Outlook.vb (backup, restore and clearing of the appointment and contact
// database) and Phone/clsPhoneContacts.vb (a caller's name by phone number) call. The appointments and contacts
// are kept in the device stand-in's object store databases DB_POutlookCalendar and DB_Contacts, which
// ProntoLib.Utilities backs up into and restores from a database file.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Text.RegularExpressions;
using ProntoDevice;

namespace InTheHand.WindowsMobile.PocketOutlook
{
    /// <summary>
    /// Keeps appointments and contacts as PimItem objects in two shared lists taken from the object
    /// store, one per folder, and every session reaches them through the same static folders. An
    /// item made by AddNew, or read by index or by enumeration, is tied to its collection. Its
    /// Update then adds it to the list if it is absent, or raises ItemChanged if it is already
    /// there, and its Delete removes it; the events fire after the list lock is released. A
    /// recurring appointment carries its pattern and its exceptions itself. GetOccurrence returns a
    /// copy moved to the occurrence's date, and that copy's Update or Delete records an exception
    /// on the series and saves the series in its place.
    /// </summary>
    public enum Sensitivity { Normal = 0, Personal = 1, Private = 2, Confidential = 3 }
    public enum BusyStatus { Free = 0, Tentative = 1, Busy = 2, OutOfOffice = 3 }
    public enum RecurrenceType { Day = 0, Week = 1, Month = 2, MonthNth = 3, Year = 5, YearNth = 6 }
    public enum WeekOfMonth { First = 1, Second = 2, Third = 3, Fourth = 4, Last = 5 }
    [Flags] public enum DaysOfWeek { Sunday = 1, Monday = 2, Tuesday = 4, Wednesday = 8, Thursday = 16, Friday = 32, Saturday = 64 }
    public enum Month { January = 1, February, March, April, May, June, July, August, September, October, November, December }

    public class PimItemEventArgs : EventArgs
    {
        public PimItemEventArgs(object item) { Item = item; }
        public object Item { get; private set; }
    }

    public delegate void PimItemEventHandler(object sender, PimItemEventArgs e);

    /// <summary>The session: the appointment and contact folders of the one store.</summary>
    public class OutlookSession : IDisposable
    {
        static readonly AppointmentFolder appointments = new AppointmentFolder();
        static readonly ContactFolder contacts = new ContactFolder();
        public AppointmentFolder Appointments { get { return appointments; } }
        public ContactFolder Contacts { get { return contacts; } }
        /// <summary>
        /// Dispose releases nothing in this stub, whereas the library's OutlookSession.Dispose ends
        /// the Pocket Outlook session it opened.
        /// </summary>
        public void Dispose() { }
    }

    public class AppointmentFolder
    {
        readonly AppointmentCollection items = new AppointmentCollection(ObjectStore.Database("DB_POutlookCalendar"));
        public AppointmentCollection Items { get { return items; } }
    }

    public class ContactFolder
    {
        readonly ContactCollection items = new ContactCollection(ObjectStore.Database("DB_Contacts"));
        public ContactCollection Items { get { return items; } }
    }

    /// <summary>A store item: Update adds a new item to its folder or saves a change, Delete removes it.</summary>
    [Serializable]
    public abstract class PimItem
    {
        [NonSerialized] internal PimItemCollection Owner;
        public virtual void Update() { if (Owner != null) Owner.Save(this); }
        public virtual void Delete() { if (Owner != null) Owner.Remove(this); }
    }

    public abstract class PimItemCollection : IEnumerable
    {
        protected readonly List<object> store;
        internal PimItemCollection(List<object> store) { this.store = store; }

        public event PimItemEventHandler ItemAdded;
        public event PimItemEventHandler ItemChanged;
        public event PimItemEventHandler ItemDeleted;

        public int Count { get { lock (store) return store.Count; } }

        internal void Save(PimItem item)
        {
            bool added;
            lock (store) { added = !store.Contains(item); if (added) store.Add(item); }
            (added ? ItemAdded : ItemChanged)?.Invoke(this, new PimItemEventArgs(item));
        }

        internal void Remove(PimItem item)
        {
            bool removed;
            lock (store) removed = store.Remove(item);
            if (removed) ItemDeleted?.Invoke(this, new PimItemEventArgs(item));
        }

        public void RemoveAt(int index)
        {
            object item;
            lock (store) { item = store[index]; store.RemoveAt(index); }
            ItemDeleted?.Invoke(this, new PimItemEventArgs(item));
        }

        public void Clear()
        {
            List<object> gone;
            lock (store) { gone = new List<object>(store); store.Clear(); }
            foreach (object item in gone) ItemDeleted?.Invoke(this, new PimItemEventArgs(item));
        }

        protected PimItem At(int index) { lock (store) return Own((PimItem)store[index]); }

        protected PimItem Own(PimItem item) { item.Owner = this; return item; }

        /// <summary>A snapshot, so an item's Update or Delete inside a For Each does not break the loop.</summary>
        public IEnumerator GetEnumerator()
        {
            List<object> items;
            lock (store) items = new List<object>(store);
            foreach (PimItem item in items) yield return Own(item);
        }
    }

    public class AppointmentCollection : PimItemCollection
    {
        internal AppointmentCollection(List<object> store) : base(store) { }
        public Appointment this[int index] { get { return (Appointment)At(index); } }
        /// <summary>A new appointment of this folder; it is stored by its first Update.</summary>
        public Appointment AddNew() { return (Appointment)Own(new Appointment()); }
    }

    public class ContactCollection : PimItemCollection
    {
        internal ContactCollection(List<object> store) : base(store) { }
        public Contact this[int index] { get { return (Contact)At(index); } }
        public Contact AddNew() { return (Contact)Own(new Contact()); }

        /// <summary>
        /// The contacts that match a filter of the form [Property] = "text" or [Property] = "text" ...
        /// (exact, case-sensitive text); a filter it cannot read throws ArgumentException.
        /// </summary>
        public ContactCollection Restrict(string filter)
        {
            var clauses = new List<KeyValuePair<PropertyInfo, string>>();
            string rest = Regex.Replace(filter, "\\[(\\w+)\\]\\s*=\\s*\"([^\"]*)\"", m =>
            {
                PropertyInfo p = typeof(Contact).GetProperty(m.Groups[1].Value);
                if (p == null) throw new ArgumentException("unknown property " + m.Groups[1].Value, "filter");
                clauses.Add(new KeyValuePair<PropertyInfo, string>(p, m.Groups[2].Value));
                return "";
            });
            // After every [Property] = "text" clause is cut out, only the word OR and whitespace
            // may remain, so this stub accepts equality clauses joined by OR alone; Pocket
            // Outlook's Restrict also takes AND and the operators <, >, <=, >= and <>, which throw
            // ArgumentException here.
            if (clauses.Count == 0 || Regex.Replace(rest, "(?i)\\bor\\b", "").Trim().Length > 0)
                throw new ArgumentException("filter not understood: " + filter, "filter");
            var found = new List<object>();
            foreach (Contact c in this)
                if (clauses.Exists(k => string.Equals((string)k.Key.GetValue(c, null), k.Value, StringComparison.Ordinal))) found.Add(c);
            return new ContactCollection(found);
        }
    }

    [Serializable]
    public class Contact : PimItem
    {
        public string FirstName { get; set; } = "";
        public string LastName { get; set; } = "";
        public string CompanyName { get; set; } = "";
        public string Body { get; set; } = "";
        public string HomeTelephoneNumber { get; set; } = "";
        public string BusinessTelephoneNumber { get; set; } = "";
        public string MobileTelephoneNumber { get; set; } = "";
    }

    [Serializable]
    public class Recipient
    {
        public Recipient(string name, string address) { Name = name; Address = address; }
        public string Name { get; set; }
        public string Address { get; set; }
    }

    [Serializable]
    public class RecipientCollection : IEnumerable
    {
        readonly List<Recipient> list = new List<Recipient>();
        public int Count { get { return list.Count; } }
        public void Add(Recipient r) { list.Add(r); }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    [Serializable]
    public class Appointment : PimItem
    {
        public string Subject { get; set; } = "";
        public string Location { get; set; } = "";
        public string Body { get; set; } = "";
        public byte[] BodyInk { get; set; } = new byte[0];
        public string Categories { get; set; } = "";
        public DateTime Start { get; set; } = DateTime.Today;
        public DateTime End { get; set; } = DateTime.Today;
        public bool AllDayEvent { get; set; }
        public Sensitivity Sensitivity { get; set; } = Sensitivity.Normal;
        public BusyStatus BusyStatus { get; set; } = BusyStatus.Busy;
        public bool ReminderSet { get; set; }
        public int ReminderMinutesBeforeStart { get; set; } = 15;
        public bool ReminderSound { get; set; }
        public string ReminderSoundFile { get; set; } = "";
        public bool ReminderVibrate { get; set; }
        public bool ReminderRepeat { get; set; }
        public bool ReminderLed { get; set; }
        public bool ReminderDialog { get; set; }
        public RecipientCollection Recipients { get; } = new RecipientCollection();

        /// <summary>Keeps Start and moves End.</summary>
        public TimeSpan Duration { get { return End - Start; } set { End = Start + value; } }

        AppointmentRecurrence recurrence;
        /// <summary>The series pattern; the appointment recurs once a pattern value was set.</summary>
        public AppointmentRecurrence RecurrencePattern { get { return recurrence ?? (recurrence = new AppointmentRecurrence(this)); } }
        public bool IsRecurring { get { return recurrence != null && recurrence.IsSet; } }

        // An occurrence of a series (GetOccurrence): saved and deleted as an exception of its series.
        internal Appointment Series;
        internal RecurrenceException Occurrence;

        public override void Update()
        {
            if (Series == null) { base.Update(); return; }
            Series.RecurrencePattern.Exceptions.Keep(Occurrence);
            Series.Update();
        }

        public override void Delete()
        {
            if (Series == null) { base.Delete(); return; }
            Occurrence.Deleted = true;
            Series.RecurrencePattern.Exceptions.Keep(Occurrence);
            Series.Update();
        }

        internal Appointment CopyAt(DateTime start)
        {
            var a = (Appointment)MemberwiseClone();
            a.recurrence = null;
            a.Owner = null;
            a.Start = start;
            a.End = start + (recurrence != null && recurrence.Duration > TimeSpan.Zero ? recurrence.Duration : Duration);
            return a;
        }
    }

    [Serializable]
    public class AppointmentRecurrence
    {
        readonly Appointment series;
        internal bool IsSet;
        internal AppointmentRecurrence(Appointment series) { this.series = series; }

        T Set<T>(T value) { IsSet = true; return value; }
        RecurrenceType type = RecurrenceType.Week; int interval = 1, dayOfMonth = 1, occurrences;
        WeekOfMonth instance = WeekOfMonth.First; DaysOfWeek days = DaysOfWeek.Monday; Month month = Month.January;
        DateTime patternStartDate, patternStartTime, patternEndDate = DateTime.MaxValue.Date; bool noEndDate; TimeSpan duration;

        public RecurrenceType RecurrenceType { get { return type; } set { type = Set(value); } }
        public int Interval { get { return interval; } set { interval = Set(value); } }
        public WeekOfMonth Instance { get { return instance; } set { instance = Set(value); } }
        public DaysOfWeek DaysOfWeekMask { get { return days; } set { days = Set(value); } }
        public int DayOfMonth { get { return dayOfMonth; } set { dayOfMonth = Set(value); } }
        public Month MonthOfYear { get { return month; } set { month = Set(value); } }
        public int Occurrences { get { return occurrences; } set { occurrences = Set(value); } }
        public bool NoEndDate { get { return noEndDate; } set { noEndDate = Set(value); } }
        public DateTime PatternStartDate { get { return patternStartDate; } set { patternStartDate = Set(value.Date); series.Start = value.Date + series.Start.TimeOfDay; } }
        public DateTime PatternStartTime { get { return patternStartTime; } set { patternStartTime = Set(value); series.Start = series.Start.Date + value.TimeOfDay; } }
        public DateTime PatternEndDate { get { return patternEndDate; } set { patternEndDate = Set(value.Date); } }
        public TimeSpan Duration { get { return duration; } set { duration = Set(value); series.End = series.Start + value; } }
        public RecurrenceExceptionCollection Exceptions { get; } = new RecurrenceExceptionCollection();

        /// <summary>The occurrence of the series on that date (its exception if one was saved) to change or delete.</summary>
        public Appointment GetOccurrence(DateTime date)
        {
            RecurrenceException e = Exceptions.On(date) ?? new RecurrenceException(date, series.CopyAt(date));
            e.AppointmentItem.Series = series;
            e.AppointmentItem.Occurrence = e;
            return e.AppointmentItem;
        }
    }

    [Serializable]
    public class RecurrenceException
    {
        internal RecurrenceException(DateTime originalDate, Appointment item) { OriginalDate = originalDate; AppointmentItem = item; }
        public DateTime OriginalDate { get; private set; }
        public bool Deleted { get; internal set; }
        public Appointment AppointmentItem { get; private set; }
    }

    [Serializable]
    public class RecurrenceExceptionCollection : IEnumerable
    {
        readonly List<RecurrenceException> list = new List<RecurrenceException>();
        public int Count { get { return list.Count; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
        internal RecurrenceException On(DateTime date) { return list.Find(e => e.OriginalDate.Date == date.Date); }
        internal void Keep(RecurrenceException e) { if (!list.Contains(e)) list.Add(e); }
    }
}
