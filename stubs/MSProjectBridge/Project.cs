// Stand-in for the MSProjectBridge library (the MS Project XML object model used by part 015,
// GarvaNor): a project with its calendars and tasks, written by Save as an MS Project XML file
// (namespace http://schemas.microsoft.com/project). Only the members part 015 calls.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace MSProjectBridge
{
    /// <summary>A project: header fields, calendars and tasks; Save writes the XML file.</summary>
    public class Project
    {
        internal static readonly XNamespace Ns = "http://schemas.microsoft.com/project";

        public string Title { get; set; } = "";
        public string Subject { get; set; } = "";
        public string Company { get; set; } = "";
        public string Manager { get; set; } = "";
        public string Author { get; set; } = "";
        public DateTime CreationDate { get; set; } = DateTime.Now;
        public DateTime StartDate { get; set; } = DateTime.Today;
        public DateTime FinishDate { get; set; } = DateTime.Today;
        /// <summary>0 = Sunday, 1 = Monday ...</summary>
        public int WeekStartDay { get; set; } = 1;
        public int MinutesPerDay { get; set; } = 480;
        public int MinutesPerWeek { get; set; } = 2400;
        public int DaysPerMonth { get; set; } = 20;

        public List<Calendar> Calendars { get; } = new List<Calendar>();
        public List<Task> Tasks { get; } = new List<Task>();

        /// <summary>Writes the project as an MS Project XML document to fileName.</summary>
        public void Save(string fileName)
        {
            var project = new XElement(Ns + "Project",
                new XElement(Ns + "SaveVersion", 14),
                new XElement(Ns + "Name", System.IO.Path.GetFileName(fileName)),
                new XElement(Ns + "Title", Title ?? ""),
                new XElement(Ns + "Subject", Subject ?? ""),
                new XElement(Ns + "Company", Company ?? ""),
                new XElement(Ns + "Manager", Manager ?? ""),
                new XElement(Ns + "Author", Author ?? ""),
                new XElement(Ns + "CreationDate", Utility.FormatDate(CreationDate)),
                new XElement(Ns + "ScheduleFromStart", 1),
                new XElement(Ns + "StartDate", Utility.FormatDate(StartDate)),
                new XElement(Ns + "FinishDate", Utility.FormatDate(FinishDate)),
                new XElement(Ns + "CalendarUID", Calendars.Count > 0 ? Calendars[0].UID : 1),
                new XElement(Ns + "MinutesPerDay", MinutesPerDay),
                new XElement(Ns + "MinutesPerWeek", MinutesPerWeek),
                new XElement(Ns + "DaysPerMonth", DaysPerMonth),
                new XElement(Ns + "WeekStartDay", WeekStartDay));

            var calendars = new XElement(Ns + "Calendars");
            if (Calendars.Count == 0)
                calendars.Add(Calendar.StandardCalendar().ToXml());
            foreach (var c in Calendars) calendars.Add(c.ToXml());
            project.Add(calendars);

            var tasks = new XElement(Ns + "Tasks");
            foreach (var t in Tasks) tasks.Add(t.ToXml());
            project.Add(tasks);

            new XDocument(new XDeclaration("1.0", "UTF-8", "yes"), project).Save(fileName);
        }
    }

    /// <summary>Helpers for the project file: date and duration text, weekday counts.</summary>
    public static class Utility
    {
        internal static string FormatDate(DateTime d) => d.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);

        /// <summary>Duration text of the project file, e.g. PT16H0M0S.</summary>
        internal static string FormatDuration(TimeSpan d)
        {
            long totalHours = (long)Math.Floor(d.TotalHours);
            return "PT" + totalHours + "H" + d.Minutes + "M" + d.Seconds + "S";
        }

        internal static string FormatTime(TimeSpan t) => new DateTime(1, 1, 1).Add(t).ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);

        /// <summary>Number of days from Monday to Friday between the two dates, both days counted.</summary>
        public static int GetNoOfWeekDays(DateTime start, DateTime finish)
        {
            int count = 0;
            for (var day = start.Date; day <= finish.Date; day = day.AddDays(1))
                if (day.DayOfWeek != DayOfWeek.Saturday && day.DayOfWeek != DayOfWeek.Sunday) count++;
            return count;
        }
    }
}
