// Stand-in for the MSProjectBridge library (the MS Project XML object model used by part 015,
// GarvaNor): a task of the project file and its predecessor links.
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace MSProjectBridge
{
    /// <summary>One task (or summary task) of the project file.</summary>
    public class Task
    {
        public int UID { get; set; }
        public int ID { get; set; }
        public string Name { get; set; } = "";
        public int Active { get; set; } = 1;
        /// <summary>1 = manually scheduled, 0 = automatically scheduled.</summary>
        public int Manual { get; set; }
        /// <summary>0 fixed units, 1 fixed duration, 2 fixed work.</summary>
        public int Type { get; set; }
        public int OutlineLevel { get; set; } = 1;
        public byte Summary { get; set; }
        public int Milestone { get; set; }
        public int ConstraintType { get; set; }
        public int CalendarUID { get; set; } = -1;

        public DateTime Start { get; set; }
        public DateTime Finish { get; set; }
        public TimeSpan Duration { get; set; }
        public string ManualStart { get; set; } = "";
        public string ManualFinish { get; set; } = "";
        public string ManualDuration { get; set; } = "";
        public DateTime EarlyStart { get; set; }
        public DateTime EarlyFinish { get; set; }
        public DateTime LateStart { get; set; }
        public DateTime LateFinish { get; set; }
        public DateTime ActualStart { get; set; }
        public DateTime ActualFinish { get; set; }
        public TimeSpan ActualDuration { get; set; }

        public List<PredecessorLink> PredecessorLink { get; } = new List<PredecessorLink>();

        /// <summary>Start as written in the project file.</summary>
        public string StartString => Utility.FormatDate(Start);
        /// <summary>Finish as written in the project file.</summary>
        public string FinishString => Utility.FormatDate(Finish);
        /// <summary>Duration as written in the project file (PTnHnMnS).</summary>
        public string DurationString => Utility.FormatDuration(Duration);

        internal XElement ToXml()
        {
            XNamespace ns = Project.Ns;
            var e = new XElement(ns + "Task",
                new XElement(ns + "UID", UID),
                new XElement(ns + "ID", ID),
                new XElement(ns + "Name", Name ?? ""),
                new XElement(ns + "Active", Active),
                new XElement(ns + "Manual", Manual),
                new XElement(ns + "Type", Type),
                new XElement(ns + "OutlineLevel", OutlineLevel),
                new XElement(ns + "Start", StartString),
                new XElement(ns + "Finish", FinishString),
                new XElement(ns + "Duration", DurationString),
                new XElement(ns + "ManualStart", string.IsNullOrEmpty(ManualStart) ? StartString : ManualStart),
                new XElement(ns + "ManualFinish", string.IsNullOrEmpty(ManualFinish) ? FinishString : ManualFinish),
                new XElement(ns + "ManualDuration", string.IsNullOrEmpty(ManualDuration) ? DurationString : ManualDuration),
                new XElement(ns + "DurationFormat", 7),
                new XElement(ns + "Milestone", Milestone),
                new XElement(ns + "Summary", Summary),
                new XElement(ns + "EarlyStart", Utility.FormatDate(EarlyStart)),
                new XElement(ns + "EarlyFinish", Utility.FormatDate(EarlyFinish)),
                new XElement(ns + "LateStart", Utility.FormatDate(LateStart)),
                new XElement(ns + "LateFinish", Utility.FormatDate(LateFinish)),
                new XElement(ns + "ConstraintType", ConstraintType),
                new XElement(ns + "CalendarUID", CalendarUID),
                new XElement(ns + "ActualStart", Utility.FormatDate(ActualStart)),
                new XElement(ns + "ActualFinish", Utility.FormatDate(ActualFinish)),
                new XElement(ns + "ActualDuration", Utility.FormatDuration(ActualDuration)));
            foreach (var link in PredecessorLink) e.Add(link.ToXml());
            return e;
        }
    }

    /// <summary>A link from a predecessor task to the task that holds it.</summary>
    public class PredecessorLink
    {
        public int PredecessorUID { get; set; }
        /// <summary>0 FF, 1 FS, 2 SF, 3 SS.</summary>
        public int Type { get; set; } = 1;
        public int CrossProject { get; set; }
        /// <summary>Lag in tenths of a minute.</summary>
        public int LinkLag { get; set; }
        public int LagFormat { get; set; } = 7;

        internal XElement ToXml()
        {
            XNamespace ns = Project.Ns;
            return new XElement(ns + "PredecessorLink",
                new XElement(ns + "PredecessorUID", PredecessorUID),
                new XElement(ns + "Type", Type),
                new XElement(ns + "CrossProject", CrossProject),
                new XElement(ns + "LinkLag", LinkLag),
                new XElement(ns + "LagFormat", LagFormat));
        }
    }
}
