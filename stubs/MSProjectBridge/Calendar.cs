// Stand-in for the MSProjectBridge library (the MS Project XML object model used by part 015,
// GarvaNor): calendars, their week days, working times and exceptions.
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace MSProjectBridge
{
    /// <summary>Day of a calendar week as numbered in the project file: Sunday = 1 ... Saturday = 7.</summary>
    public enum DayType
    {
        Exception = 0,
        Sunday = 1,
        Monday = 2,
        Tuesday = 3,
        Wednesday = 4,
        Thursday = 5,
        Friday = 6,
        Saturday = 7
    }

    /// <summary>A base calendar of the project file.</summary>
    public class Calendar
    {
        public Calendar(int uid, string name)
        {
            UID = uid;
            Name = name;
        }

        public int UID { get; set; }
        public string Name { get; set; }
        public List<WeekDay> WeekDays { get; } = new List<WeekDay>();
        public List<Exception> Exceptions { get; } = new List<Exception>();

        /// <summary>Monday to Friday, 8:00-12:00 and 13:00-17:00: written when the project names no calendar.</summary>
        internal static Calendar StandardCalendar()
        {
            var c = new Calendar(1, "Standard");
            for (int d = 1; d <= 7; d++)
            {
                bool working = d >= 2 && d <= 6;
                var day = new WeekDay((DayType)d, working);
                if (working)
                {
                    day.WorkingTimes.Add(new WorkingTime { FromTime = TimeSpan.FromHours(8), ToTime = TimeSpan.FromHours(12) });
                    day.WorkingTimes.Add(new WorkingTime { FromTime = TimeSpan.FromHours(13), ToTime = TimeSpan.FromHours(17) });
                }
                c.WeekDays.Add(day);
            }
            return c;
        }

        internal XElement ToXml()
        {
            XNamespace ns = Project.Ns;
            var e = new XElement(ns + "Calendar",
                new XElement(ns + "UID", UID),
                new XElement(ns + "Name", Name ?? ""),
                new XElement(ns + "IsBaseCalendar", 1),
                new XElement(ns + "BaseCalendarUID", -1));
            var days = new XElement(ns + "WeekDays");
            foreach (var d in WeekDays) days.Add(d.ToXml());
            e.Add(days);
            if (Exceptions.Count > 0)
            {
                var exceptions = new XElement(ns + "Exceptions");
                foreach (var x in Exceptions) exceptions.Add(x.ToXml());
                e.Add(exceptions);
            }
            return e;
        }
    }

    /// <summary>One day of a calendar week and its working times.</summary>
    public class WeekDay
    {
        public WeekDay(DayType dayType, bool isWorking)
        {
            DayType = dayType;
            DayWorking = isWorking ? 1 : 0;
        }

        public DayType DayType { get; set; }
        public int DayWorking { get; set; }
        public List<WorkingTime> WorkingTimes { get; } = new List<WorkingTime>();

        internal XElement ToXml()
        {
            XNamespace ns = Project.Ns;
            var e = new XElement(ns + "WeekDay",
                new XElement(ns + "DayType", (int)DayType),
                new XElement(ns + "DayWorking", DayWorking));
            if (WorkingTimes.Count > 0) e.Add(WorkingTime.ListToXml(WorkingTimes));
            return e;
        }
    }

    /// <summary>A span of working time within a day (time of day from midnight).</summary>
    public class WorkingTime
    {
        public TimeSpan FromTime { get; set; }
        public TimeSpan ToTime { get; set; }

        internal static XElement ListToXml(IEnumerable<WorkingTime> times)
        {
            XNamespace ns = Project.Ns;
            var e = new XElement(ns + "WorkingTimes");
            foreach (var t in times)
                e.Add(new XElement(ns + "WorkingTime",
                    new XElement(ns + "FromTime", Utility.FormatTime(t.FromTime)),
                    new XElement(ns + "ToTime", Utility.FormatTime(t.ToTime))));
            return e;
        }
    }

    /// <summary>A span of dates.</summary>
    public class TimePeriod
    {
        public DateTime FromDate { get; set; }
        public DateTime ToDate { get; set; }
    }

    /// <summary>A calendar exception (a recurring or single period with its own working state).</summary>
    public class Exception
    {
        public int EnteredByOccurrences { get; set; }
        public TimePeriod TimePeriod { get; set; }
        public int Occurrences { get; set; }
        public string Name { get; set; } = "";
        public int Type { get; set; }
        public int Period { get; set; }
        public int DaysOfWeek { get; set; }
        public int Month { get; set; }
        public int MonthDay { get; set; }
        public int DayWorking { get; set; }
        public List<WorkingTime> WorkingTimes { get; set; }

        internal XElement ToXml()
        {
            XNamespace ns = Project.Ns;
            var e = new XElement(ns + "Exception",
                new XElement(ns + "EnteredByOccurrences", EnteredByOccurrences));
            if (TimePeriod != null)
                e.Add(new XElement(ns + "TimePeriod",
                    new XElement(ns + "FromDate", Utility.FormatDate(TimePeriod.FromDate)),
                    new XElement(ns + "ToDate", Utility.FormatDate(TimePeriod.ToDate))));
            e.Add(new XElement(ns + "Occurrences", Occurrences),
                  new XElement(ns + "Name", Name ?? ""),
                  new XElement(ns + "Type", Type),
                  new XElement(ns + "Period", Period),
                  new XElement(ns + "DaysOfWeek", DaysOfWeek),
                  new XElement(ns + "Month", Month),
                  new XElement(ns + "MonthDay", MonthDay),
                  new XElement(ns + "DayWorking", DayWorking));
            if (WorkingTimes != null && WorkingTimes.Count > 0) e.Add(WorkingTime.ListToXml(WorkingTimes));
            return e;
        }
    }
}
