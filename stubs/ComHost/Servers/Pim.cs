// Stands in for the device's personal information manager behind PocketOutlook.Application: an
// item store kept in memory per application object, with its default folders (Calendar,
// Contacts, Tasks, Cities, Infrared), contacts, appointments (recipients, recurrence patterns and
// their exceptions), tasks, cities and time zones. There is no infrared port: the infrared calls
// fail as on a device without one.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace ComHost.Servers
{
    [ComServer("PocketOutlook.Application", Interface = "IPOutlookApp")]
    public class PimApplication
    {
        internal const int Calendar = 9, Contacts = 10, Tasks = 13, Cities = 101, Infrared = 102;
        internal const int NoDevice = unchecked((int)0x80070015);
        internal static readonly DateTime NoDate = new DateTime(4501, 1, 1);
        internal readonly Dictionary<int, List<PimItem>> Store = new[] { Calendar, Contacts, Tasks, Cities, Infrared }.ToDictionary(f => f, f => new List<PimItem>());
        int lastOid;
        bool loggedOn;
        City home, visiting;

        public PimApplication()
        {
            // Only these three cities are seeded, marked as ROM cities, whereas a device's city
            // list holds many more.
            foreach (var c in new[] { new City(this) { Name = "London", Country = "United Kingdom", AirportCode = "LHR", AreaCode = "20", CountryPhoneCode = "44", TimezoneIndex = 85, Latitude = 5130, Longitude = -10 },
                                      new City(this) { Name = "Seattle", Country = "United States", AirportCode = "SEA", AreaCode = "206", CountryPhoneCode = "1", TimezoneIndex = 4, Latitude = 4736, Longitude = -12219 },
                                      new City(this) { Name = "Berlin", Country = "Germany", AirportCode = "TXL", AreaCode = "30", CountryPhoneCode = "49", TimezoneIndex = 110, Latitude = 5231, Longitude = 1324 } })
            {
                c.InROM = true;
                c.Save();
            }
            home = (City)Store[Cities][1];
            visiting = (City)Store[Cities][0];
        }

        internal int NextOid() { return ++lastOid; }

        internal void Need()
        {
            if (!loggedOn) throw new Fault(Fault.E_FAIL, "Not logged on to Pocket Outlook.");
        }

        public PimApplication Application { get { return this; } }
        public string Version { get { return "3.0"; } }
        public bool OutlookCompatible { get { return true; } }
        public int CurrentCityIndex { get; set; }
        public City HomeCity { get { return home; } set { home = value; } }
        public City VisitingCity { get { return visiting; } set { visiting = value; } }

        /// <summary>
        /// The window handle is ignored here. The real call uses it as the parent of any dialog it
        /// shows.
        /// </summary>
        public void Logon(int hwnd = 0) { loggedOn = true; }
        public void Logoff() { loggedOn = false; }

        public PimItem CreateItem(int type)
        {
            Need();
            switch (type)
            {
                case 1: return new Appointment(this);
                case 2: return new Contact(this);
                case 3: return new Task(this);
                case 102: return new City(this);
            }
            throw new Fault(Fault.E_INVALIDARG, null);
        }

        public Folder GetDefaultFolder(int folder)
        {
            Need();
            if (!Store.ContainsKey(folder)) throw new Fault(Fault.E_INVALIDARG, null);
            return new Folder(this, folder);
        }

        public PimItem GetItemFromOid(int oid)
        {
            Need();
            PimItem item = Store.Values.SelectMany(l => l).FirstOrDefault(i => i.Oid == oid);
            if (item == null) throw new Fault(Fault.E_INVALIDARG, null);
            return item;
        }

        public TimeZone GetTimeZoneFromIndex(int index)
        {
            Need();
            TimeZone zone = TimeZone.Table.FirstOrDefault(z => z.Index == index);
            if (zone == null) throw new Fault(Fault.E_INVALIDARG, null);
            return zone.For(this);
        }

        public void ReceiveFromInfrared() { throw new Fault(NoDevice, null); }
    }

    [ComServer(Interface = "IFolder")]
    public class Folder
    {
        readonly PimApplication app;
        readonly int id;
        internal Folder(PimApplication app, int id) { this.app = app; this.id = id; }
        public PimApplication Application { get { return app; } }
        public int DefaultItemType { get { return id == PimApplication.Calendar ? 1 : id == PimApplication.Tasks ? 3 : id == PimApplication.Cities ? 102 : 2; } }
        public Items Items { get { return new Items(app, id, null, null, false); } }

        public void AddItemToInfraredFolder(int type, PimItem item)
        {
            if (id != PimApplication.Infrared) throw new Fault(Fault.E_INVALIDARG, null);
            app.Store[id].Add(item);
        }

        public void SendToInfrared() { throw new Fault(PimApplication.NoDevice, null); }
        public Items ReceiveFromInfrared() { throw new Fault(PimApplication.NoDevice, null); }
    }

    /// <summary>The items of a folder, live, optionally restricted and sorted; indexes count from 1.</summary>
    [ComServer(Interface = "IPOutlookItemCollection")]
    public class Items : IEnumerable
    {
        readonly PimApplication app;
        readonly int folder;
        readonly Func<Func<string, object>, bool> restriction;
        string sortBy;
        bool descending;
        Func<Func<string, object>, bool> finding;
        int found;

        internal Items(PimApplication app, int folder, Func<Func<string, object>, bool> restriction, string sortBy, bool descending)
        {
            this.app = app;
            this.folder = folder;
            this.restriction = restriction;
            this.sortBy = sortBy;
            this.descending = descending;
        }

        List<PimItem> List()
        {
            var list = app.Store[folder].Where(i => restriction == null || restriction(i.Get)).ToList();
            if (sortBy == null) return list;
            var sorted = list.OrderBy(i => i.Get(sortBy), Comparer<object>.Create(Criteria.Compare));
            return (descending ? sorted.Reverse() : sorted).ToList();
        }

        public PimApplication Application { get { return app; } }
        public int Count { get { return List().Count; } }
        /// <summary>
        /// The flag is stored but List ignores it, so each recurring appointment appears once. In
        /// the real collection, setting it makes a restricted calendar collection list each
        /// occurrence.
        /// </summary>
        public bool IncludeRecurrences { get; set; }
        public IEnumerator GetEnumerator() { return List().GetEnumerator(); }

        public PimItem Item(int index)
        {
            var list = List();
            if (index < 1 || index > list.Count) throw new Fault(Fault.DISP_E_BADINDEX, null);
            return list[index - 1];
        }

        public PimItem Add()
        {
            PimItem item = app.CreateItem(new Folder(app, folder).DefaultItemType);
            item.Folder = folder;
            return item;
        }

        public void Remove(int index) { Item(index).Delete(); }

        public void Sort(string property, bool descending = false)
        {
            sortBy = property.Trim('[', ']');
            this.descending = descending;
        }

        public Items Restrict(string restriction)
        {
            var test = Criteria.Parse(restriction, Fault.E_INVALIDARG);
            return new Items(app, folder, this.restriction == null ? test : g => this.restriction(g) && test(g), sortBy, descending);
        }

        public PimItem Find(string restriction)
        {
            finding = Criteria.Parse(restriction, Fault.E_INVALIDARG);
            found = 0;
            return FindNext();
        }

        public PimItem FindNext()
        {
            if (finding == null) throw new Fault(Fault.E_FAIL, "Find was not called.");
            var list = List();
            while (found < list.Count) if (finding(list[found++].Get)) return list[found - 1];
            return null;
        }
    }

    /// <summary>What every item has: its store, Oid (0 until saved), Save, Delete, Copy, Display.</summary>
    public abstract class PimItem
    {
        internal readonly PimApplication App;
        internal int Folder;
        protected PimItem(PimApplication app, int folder) { App = app; Folder = folder; }

        public PimApplication Application { get { return App; } }
        public int Oid { get; private set; }

        /// <summary>A property's value by name, for Restrict, Find and Sort.</summary>
        internal object Get(string name)
        {
            PropertyInfo p = GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (p == null) throw new Fault(Fault.E_INVALIDARG, "Unknown property: " + name);
            return p.GetValue(this, null);
        }

        public virtual void Save()
        {
            if (Oid != 0) return;
            Oid = App.NextOid();
            App.Store[Folder].Add(this);
        }

        public virtual void Delete()
        {
            App.Store[Folder].Remove(this);
            Oid = 0;
        }

        public PimItem Copy()
        {
            var copy = (PimItem)MemberwiseClone();
            copy.Oid = 0;
            copy.Copied();
            return copy;
        }

        protected virtual void Copied() { }

        /// <summary>
        /// Display does nothing here, whereas the real item opens in its application's window.
        /// </summary>
        public void Display() { }
    }

    [ComServer(Interface = "IContact")]
    public class Contact : PimItem
    {
        internal Contact(PimApplication app) : base(app, PimApplication.Contacts) { }
        public DateTime Anniversary { get; set; } = PimApplication.NoDate;
        public DateTime Birthday { get; set; } = PimApplication.NoDate;
        public string AssistantName { get; set; } = "";
        public string AssistantTelephoneNumber { get; set; } = "";
        public string Body { get; set; } = "";
        public string Business2TelephoneNumber { get; set; } = "";
        public string BusinessAddressCity { get; set; } = "";
        public string BusinessAddressCountry { get; set; } = "";
        public string BusinessAddressPostalCode { get; set; } = "";
        public string BusinessAddressState { get; set; } = "";
        public string BusinessAddressStreet { get; set; } = "";
        public string BusinessFaxNumber { get; set; } = "";
        public string BusinessTelephoneNumber { get; set; } = "";
        public string CarTelephoneNumber { get; set; } = "";
        public string Categories { get; set; } = "";
        public string Children { get; set; } = "";
        public string CompanyName { get; set; } = "";
        public string Department { get; set; } = "";
        public string Email1Address { get; set; } = "";
        public string Email2Address { get; set; } = "";
        public string Email3Address { get; set; } = "";
        public string FirstName { get; set; } = "";
        public string Home2TelephoneNumber { get; set; } = "";
        public string HomeAddressCity { get; set; } = "";
        public string HomeAddressCountry { get; set; } = "";
        public string HomeAddressPostalCode { get; set; } = "";
        public string HomeAddressState { get; set; } = "";
        public string HomeAddressStreet { get; set; } = "";
        public string HomeFaxNumber { get; set; } = "";
        public string HomeTelephoneNumber { get; set; } = "";
        public string JobTitle { get; set; } = "";
        public string LastName { get; set; } = "";
        public string MiddleName { get; set; } = "";
        public string MobileTelephoneNumber { get; set; } = "";
        public string OfficeLocation { get; set; } = "";
        public string OtherAddressCity { get; set; } = "";
        public string OtherAddressCountry { get; set; } = "";
        public string OtherAddressPostalCode { get; set; } = "";
        public string OtherAddressState { get; set; } = "";
        public string OtherAddressStreet { get; set; } = "";
        public string PagerNumber { get; set; } = "";
        public string RadioTelephoneNumber { get; set; } = "";
        public string Spouse { get; set; } = "";
        public string Suffix { get; set; } = "";
        public string Title { get; set; } = "";
        public string WebPage { get; set; } = "";
        public string YomiCompanyName { get; set; } = "";
        public string YomiFirstName { get; set; } = "";
        public string YomiLastName { get; set; } = "";

        string fileAs;
        /// <summary>"Last, First" unless set.</summary>
        public string FileAs
        {
            get { return fileAs ?? (LastName.Length > 0 && FirstName.Length > 0 ? LastName + ", " + FirstName : LastName + FirstName); }
            set { fileAs = value; }
        }
    }

    /// <summary>An appointment or task that can recur.</summary>
    public abstract class Recurring : PimItem
    {
        internal RecurrencePattern Pattern;
        protected Recurring(PimApplication app, int folder) : base(app, folder) { }
        internal abstract DateTime First { get; }
        public bool IsRecurring { get { return Pattern != null; } }
        public string Body { get; set; } = "";
        public string Categories { get; set; } = "";
        public string Subject { get; set; } = "";
        public int ReminderOptions { get; set; } = 4 | 8;
        public bool ReminderSet { get; set; }
        public string ReminderSoundFile { get; set; } = "";
        public int Sensitivity { get; set; }

        public RecurrencePattern GetRecurrencePattern() { return Pattern = Pattern ?? new RecurrencePattern(this); }
        public void ClearRecurrencePattern() { Pattern = null; }

        protected override void Copied()
        {
            if (Pattern != null) Pattern = Pattern.For(this);
        }
    }

    [ComServer(Interface = "IAppointment")]
    public class Appointment : Recurring
    {
        internal Appointment Master;
        internal DateTime OriginalDate;
        Recipients recipients;

        internal Appointment(PimApplication app) : base(app, PimApplication.Calendar)
        {
            Start = DateTime.Today.AddHours(DateTime.Now.Hour + 1);
            End = Start.AddHours(1);
            recipients = new Recipients(app);
        }

        internal override DateTime First { get { return Start; } }
        public bool AllDayEvent { get; set; }
        public int BusyStatus { get; set; } = 2;
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
        public int Duration { get { return (int)(End - Start).TotalMinutes; } set { End = Start.AddMinutes(value); } }
        public string Location { get; set; } = "";
        public int MeetingStatus { get; set; }
        public int ReminderMinutesBeforeStart { get; set; } = 15;
        public Recipients Recipients { get { return recipients; } }

        protected override void Copied()
        {
            base.Copied();
            recipients = recipients.Copy();
        }

        /// <summary>Saving an occurrence makes it an exception of its pattern.</summary>
        public override void Save()
        {
            if (Master == null) base.Save();
            else Master.Pattern.Except(this, false);
        }

        public override void Delete()
        {
            if (Master == null) base.Delete();
            else Master.Pattern.Except(this, true);
        }

        /// <summary>
        /// Send only marks the appointment as a meeting and saves it, and nothing goes out to the
        /// recipients. The real call sends them a meeting request.
        /// </summary>
        public void Send()
        {
            if (recipients.Count == 0) throw new Fault(Fault.E_FAIL, "The meeting has no recipients.");
            MeetingStatus = 1;
            Save();
        }

        /// <summary>
        /// Cancel only deletes the meeting here. The real call also sends a cancellation to the
        /// recipients.
        /// </summary>
        public void Cancel()
        {
            if (MeetingStatus != 1) throw new Fault(Fault.E_FAIL, "The appointment is not a meeting.");
            Delete();
        }
    }

    [ComServer(Interface = "ITask")]
    public class Task : Recurring
    {
        internal Task(PimApplication app) : base(app, PimApplication.Tasks) { }
        internal override DateTime First { get { return StartDate; } }
        public bool Complete { get; set; }
        public DateTime DateCompleted { get; set; } = PimApplication.NoDate;
        public DateTime DueDate { get; set; } = PimApplication.NoDate;
        public DateTime StartDate { get; set; } = PimApplication.NoDate;
        public DateTime ReminderTime { get; set; } = PimApplication.NoDate;
        public int Importance { get; set; } = 1;
        public bool TeamTask { get; set; }

        /// <summary>Moves the task on to its next occurrence.</summary>
        public void SkipRecurrence()
        {
            if (Pattern == null) throw new Fault(Fault.E_FAIL, "The task does not recur.");
            DateTime next = Pattern.After(StartDate);
            if (DueDate != PimApplication.NoDate) DueDate = next + (DueDate - StartDate);
            StartDate = next;
        }
    }

    [ComServer(Interface = "ICity")]
    public class City : PimItem
    {
        internal City(PimApplication app) : base(app, PimApplication.Cities) { }
        public string AirportCode { get; set; } = "";
        public string AreaCode { get; set; } = "";
        public string Country { get; set; } = "";
        public string CountryPhoneCode { get; set; } = "";
        public bool InROM { get; set; }
        public int Latitude { get; set; }
        public int Longitude { get; set; }
        public string Name { get; set; } = "";
        public int TimezoneIndex { get; set; }
    }

    [ComServer(Interface = "IRecipients")]
    public class Recipients : IEnumerable
    {
        readonly PimApplication app;
        List<Recipient> list = new List<Recipient>();
        internal Recipients(PimApplication app) { this.app = app; }
        internal Recipients Copy() { return new Recipients(app) { list = list.ToList() }; }
        public PimApplication Application { get { return app; } }
        public int Count { get { return list.Count; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }

        public Recipient Add(string name)
        {
            var r = new Recipient(app) { Name = name };
            list.Add(r);
            return r;
        }

        public Recipient Item(int index)
        {
            if (index < 1 || index > list.Count) throw new Fault(Fault.DISP_E_BADINDEX, null);
            return list[index - 1];
        }

        public void Remove(int index) { list.Remove(Item(index)); }
    }

    [ComServer(Interface = "IRecipient")]
    public class Recipient
    {
        readonly PimApplication app;
        internal Recipient(PimApplication app) { this.app = app; }
        public PimApplication Application { get { return app; } }
        public string Name { get; set; } = "";
        public string Address { get; set; } = "";

        /// <summary>Finds the address of the contact filed under Name.</summary>
        public bool Resolve(bool showDialog)
        {
            // showDialog is ignored and the first matching contact wins. The real call can show a
            // dialog to choose among ambiguous names.
            Contact c = app.Store[PimApplication.Contacts].OfType<Contact>().FirstOrDefault(x =>
                string.Equals(x.FileAs, Name, StringComparison.OrdinalIgnoreCase) || string.Equals((x.FirstName + " " + x.LastName).Trim(), Name, StringComparison.OrdinalIgnoreCase));
            if (c == null || c.Email1Address.Length == 0) return false;
            Address = c.Email1Address;
            return true;
        }
    }

    /// <summary>When an appointment or task recurs; its exceptions are changed or deleted occurrences.</summary>
    [ComServer(Interface = "IRecurrencePattern")]
    public class RecurrencePattern
    {
        Recurring item;
        readonly List<RecurrenceException> exceptions = new List<RecurrenceException>();

        internal RecurrencePattern(Recurring item)
        {
            this.item = item;
            DateTime first = item.First == PimApplication.NoDate ? DateTime.Today : item.First;
            PatternStartDate = first.Date;
            StartTime = first;
            DayOfWeekMask = 1 << (int)first.DayOfWeek;
            DayOfMonth = first.Day;
            MonthOfYear = first.Month;
            Appointment a = item as Appointment;
            Duration = a != null ? a.Duration : 0;
            EndTime = StartTime.AddMinutes(Duration);
        }

        internal RecurrencePattern For(Recurring copy)
        {
            var p = (RecurrencePattern)MemberwiseClone();
            p.item = copy;
            return p;
        }

        public PimApplication Application { get { return item.App; } }
        public int RecurrenceType { get; set; } = 1;
        public int Interval { get; set; } = 1;
        public int DayOfWeekMask { get; set; }
        public int DayOfMonth { get; set; }
        public int MonthOfYear { get; set; }
        public int Instance { get; set; } = 1;
        public int Duration { get; set; }
        public DateTime StartTime { get; set; }
        public DateTime EndTime { get; set; }
        public DateTime PatternStartDate { get; set; }
        public DateTime PatternEndDate { get; set; } = PimApplication.NoDate;
        public bool NoEndDate { get; set; } = true;
        public int Occurrences { get; set; }
        public RecurrenceExceptions Exceptions { get { return new RecurrenceExceptions(item.App, exceptions); } }

        /// <summary>Whether the pattern falls on the day (olRecursDaily, Weekly, Monthly, MonthNth, Yearly, YearNth).</summary>
        internal bool Occurs(DateTime day)
        {
            day = day.Date;
            if (day < PatternStartDate || !NoEndDate && PatternEndDate != PimApplication.NoDate && day > PatternEndDate) return false;
            int months = (day.Year - PatternStartDate.Year) * 12 + day.Month - PatternStartDate.Month;
            bool weekday = (DayOfWeekMask & (1 << (int)day.DayOfWeek)) != 0;
            int nth = (day.Day - 1) / 7 + 1;
            bool instance = nth == Instance || Instance == 5 && day.AddDays(7).Month != day.Month;
            switch (RecurrenceType)
            {
                case 0: return (day - PatternStartDate).Days % Interval == 0;
                case 1: return weekday && ((day - PatternStartDate).Days / 7) % Interval == 0;
                case 2: return day.Day == DayOfMonth && months % Interval == 0;
                case 3: return weekday && instance && months % Interval == 0;
                case 5: return day.Day == DayOfMonth && day.Month == MonthOfYear;
                case 6: return weekday && instance && day.Month == MonthOfYear;
            }
            return false;
        }

        internal DateTime After(DateTime from)
        {
            for (DateTime d = from.Date.AddDays(1); d < from.AddYears(10 * Interval + 10); d = d.AddDays(1))
                if (Occurs(d)) return d + StartTime.TimeOfDay;
            throw new Fault(Fault.E_FAIL, "The pattern has no later occurrence.");
        }

        /// <summary>The occurrence on a date, as an appointment; its Save and Delete make exceptions.</summary>
        public Appointment GetOccurrence(DateTime date)
        {
            Appointment master = item as Appointment;
            if (master == null || !Occurs(date)) throw new Fault(Fault.E_INVALIDARG, "No occurrence on that date.");
            RecurrenceException changed = exceptions.FirstOrDefault(e => e.OriginalDate == date.Date && !e.Deleted);
            if (changed != null) return changed.AppointmentItem;
            var occurrence = (Appointment)master.Copy();
            occurrence.Pattern = null;
            occurrence.Master = master;
            occurrence.OriginalDate = date.Date;
            occurrence.Start = date.Date + StartTime.TimeOfDay;
            occurrence.End = occurrence.Start.AddMinutes(master.Duration);
            return occurrence;
        }

        internal void Except(Appointment occurrence, bool deleted)
        {
            exceptions.RemoveAll(e => e.OriginalDate == occurrence.OriginalDate);
            exceptions.Add(new RecurrenceException { AppointmentItem = occurrence, Deleted = deleted, OriginalDate = occurrence.OriginalDate });
        }
    }

    [ComServer(Interface = "IExceptions")]
    public class RecurrenceExceptions : IEnumerable
    {
        readonly PimApplication app;
        readonly List<RecurrenceException> list;
        internal RecurrenceExceptions(PimApplication app, List<RecurrenceException> list) { this.app = app; this.list = list; }
        public PimApplication Application { get { return app; } }
        public int Count { get { return list.Count; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }

        public RecurrenceException Item(int index)
        {
            if (index < 1 || index > list.Count) throw new Fault(Fault.DISP_E_BADINDEX, null);
            return list[index - 1];
        }
    }

    [ComServer(Interface = "IException")]
    public class RecurrenceException
    {
        public PimApplication Application { get { return AppointmentItem.App; } }
        public Appointment AppointmentItem { get; internal set; }
        public bool Deleted { get; internal set; }
        public DateTime OriginalDate { get; internal set; }
    }

    /// <summary>The device's time zones by index, with their daylight rules (month, nth weekday, 5 = last).</summary>
    [ComServer(Interface = "ITimeZone")]
    public class TimeZone
    {
        /// <summary>
        /// GetTimeZoneFromIndex knows only these five indexes and fails with E_INVALIDARG for any
        /// other, where a device has its full zone table.
        /// </summary>
        internal static readonly TimeZone[] Table =
        {
            new TimeZone(4, "Pacific Standard Time", "Pacific Daylight Time", 480, 11, 1, 3, 2, 2),
            new TimeZone(35, "Eastern Standard Time", "Eastern Daylight Time", 300, 11, 1, 3, 2, 2),
            new TimeZone(85, "GMT Standard Time", "GMT Daylight Time", 0, 10, 5, 3, 5, 1),
            new TimeZone(110, "W. Europe Standard Time", "W. Europe Daylight Time", -60, 10, 5, 3, 5, 2),
            new TimeZone(200, "Sri Lanka Standard Time", "Sri Lanka Daylight Time", -330, 0, 0, 0, 0, 0),
        };

        internal readonly int Index;
        readonly int hour;

        TimeZone(int index, string standard, string daylight, int bias, int standardMonth, int standardInstance, int daylightMonth, int daylightInstance, int hour)
        {
            Index = index;
            StandardName = standard;
            DaylightName = daylight;
            Bias = bias;
            StandardMonthOfYear = standardMonth;
            StandardInstance = standardInstance;
            DaylightMonthOfYear = daylightMonth;
            DaylightInstance = daylightInstance;
            this.hour = hour;
        }

        internal TimeZone For(PimApplication app)
        {
            var zone = (TimeZone)MemberwiseClone();
            zone.Application = app;
            return zone;
        }

        public PimApplication Application { get; private set; }
        public int Bias { get; private set; }
        public int StandardBias { get { return 0; } }
        public int DaylightBias { get { return SupportsDST ? -60 : 0; } }
        public string StandardName { get; private set; }
        public string DaylightName { get; private set; }
        public int StandardMonthOfYear { get; private set; }
        public int StandardInstance { get; private set; }
        public int DaylightMonthOfYear { get; private set; }
        public int DaylightInstance { get; private set; }
        public int StandardDayOfWeekMask { get { return SupportsDST ? 1 : 0; } }
        public int DaylightDayOfWeekMask { get { return SupportsDST ? 1 : 0; } }
        public bool IsStandardAbsoluteDate { get { return false; } }
        public bool IsDaylightAbsoluteDate { get { return false; } }
        public bool SupportsDST { get { return DaylightMonthOfYear != 0; } }
        public DateTime StandardDate { get { return Change(StandardMonthOfYear, StandardInstance, hour); } }
        public DateTime DaylightDate { get { return Change(DaylightMonthOfYear, DaylightInstance, hour); } }

        /// <summary>This year's change: the nth (5 = last) Sunday of the month, at the hour.</summary>
        static DateTime Change(int month, int instance, int hour)
        {
            if (month == 0) return PimApplication.NoDate;
            var first = new DateTime(DateTime.Today.Year, month, 1);
            DateTime day = first.AddDays((7 - (int)first.DayOfWeek) % 7 + 7 * (instance - 1));
            while (day.Month != month) day = day.AddDays(-7);
            return day.AddHours(hour);
        }
    }
}
