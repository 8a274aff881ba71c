/*
 * Converts Gantt tasks, groups, resources, skills and calendars to XML elements and back again.
 * Each Write method builds one element. Scalar fields become attributes, and lists become child
 * elements: dependencies, assignments, skills, working hours, exceptions and custom properties.
 * The matching Read method rebuilds the object and uses a default for any attribute that is
 * missing or does not parse. Tasks, groups and resources share WriteBase and ReadBase for their
 * common fields, and every Read method ends with ResetModified. Resource skills are resolved by
 * key against a skill collection the caller supplies, so that collection has to be filled before
 * resources are read.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Xml.Linq;
using Ixdaza.Gantt.Calendars;
using Calendar = Ixdaza.Gantt.Calendars.Calendar;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Writes chart items to XML elements and reads them back (used by the project file and
    /// the clipboard). Dates are written as round-trip text, numbers in the invariant culture.
    /// </summary>
    internal static class XmlItemSerializer
    {
        /// <summary>
        /// Every number and date is formatted and parsed with this culture, so files read the same
        /// on any machine; 1.5 stays "1.5" and never becomes "1,5".
        /// </summary>
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        #region value helpers

        /// <summary>
        /// The "o" pattern keeps fractional seconds and the DateTimeKind: a Utc value ends in Z and
        /// a Local value carries an offset, so ReadDate with RoundtripKind restores the same Kind.
        /// </summary>
        internal static string D(DateTime d)
        {
            return d.ToString("o", Inv);
        }

        /// <summary>
        /// Returns the fallback when the attribute is absent or does not parse. RoundtripKind makes
        /// text ending in Z come back as a Utc value, without conversion to local time.
        /// </summary>
        internal static DateTime ReadDate(XElement e, string name, DateTime fallback)
        {
            XAttribute a = e.Attribute(name);
            DateTime d;
            if (a != null && DateTime.TryParse(a.Value, Inv, DateTimeStyles.RoundtripKind, out d)) return d;
            return fallback;
        }

        /// <summary>
        /// No parsing happens here, so only a missing attribute yields the fallback and any text
        /// that is present is returned as is; callers pass null as the fallback to detect absence.
        /// </summary>
        internal static string ReadString(XElement e, string name, string fallback)
        {
            XAttribute a = e.Attribute(name);
            return a == null ? fallback : a.Value;
        }

        /// <summary>
        /// NumberStyles.Float accepts a sign, a decimal point and an exponent, which covers what N
        /// writes; for example "1E-05" parses.
        /// </summary>
        internal static double ReadDouble(XElement e, string name, double fallback)
        {
            XAttribute a = e.Attribute(name);
            double v;
            if (a != null && double.TryParse(a.Value, NumberStyles.Float, Inv, out v)) return v;
            return fallback;
        }

        /// <summary>
        /// Text outside the int range, such as "3000000000", fails TryParse and returns the
        /// fallback, so it never overflows.
        /// </summary>
        internal static int ReadInt(XElement e, string name, int fallback)
        {
            XAttribute a = e.Attribute(name);
            int v;
            if (a != null && int.TryParse(a.Value, NumberStyles.Integer, Inv, out v)) return v;
            return fallback;
        }

        /// <summary>
        /// Used for TimeSpan tick counts, which pass the int range for any span longer than about
        /// 3.6 minutes (int.MaxValue ticks is about 214 seconds).
        /// </summary>
        internal static long ReadLong(XElement e, string name, long fallback)
        {
            XAttribute a = e.Attribute(name);
            long v;
            if (a != null && long.TryParse(a.Value, NumberStyles.Integer, Inv, out v)) return v;
            return fallback;
        }

        /// <summary>
        /// bool.TryParse ignores case, so both "true" and "True" read back, while "1" or "yes"
        /// gives the fallback.
        /// </summary>
        internal static bool ReadBool(XElement e, string name, bool fallback)
        {
            XAttribute a = e.Attribute(name);
            bool v;
            if (a != null && bool.TryParse(a.Value, out v)) return v;
            return fallback;
        }

        /// <summary>
        /// Enum.TryParse is case-sensitive here and also accepts numeric text, so "3" succeeds even
        /// when no member has that value; the member names that SetAttributeValue writes for an
        /// enum read back exactly.
        /// </summary>
        internal static T ReadEnum<T>(XElement e, string name, T fallback) where T : struct
        {
            XAttribute a = e.Attribute(name);
            T v;
            if (a != null && Enum.TryParse(a.Value, out v)) return v;
            return fallback;
        }

        /// <summary>
        /// The "R" format writes enough digits for double.Parse to restore the identical value: 0.1
        /// stays "0.1", and 1/3 keeps every digit needed to come back bit for bit.
        /// </summary>
        private static string N(double v)
        {
            return v.ToString("R", Inv);
        }

        #endregion

        #region common parts

        /// <summary>
        /// Writes the fields shared by tasks, groups and resources onto an element the caller has
        /// already named, and the caller adds its own attributes afterwards. ParentKey and the
        /// three colours are written only when set, and ReadBase uses the presence of BarColor to
        /// decide whether to rebuild a style.
        /// </summary>
        private static void WriteBase(XElement e, GanttItem item)
        {
            e.SetAttributeValue("Key", item.Key);
            e.SetAttributeValue("Text", item.Text);
            e.SetAttributeValue("Description", item.Description);
            if (item.ParentKey != null) e.SetAttributeValue("ParentKey", item.ParentKey);
            e.SetAttributeValue("Visible", item.Visible);
            e.SetAttributeValue("Expanded", item.IsExpanded);
            e.SetAttributeValue("RowIndex", item.RowIndex);
            e.SetAttributeValue("RowPosition", item.RowPosition);
            e.SetAttributeValue("LockToRow", item.LockToRow);
            e.SetAttributeValue("Selected", item.Selected);
            e.SetAttributeValue("Granularity", item.Granularity);
            // Colours are stored as 32-bit ARGB integers; opaque blue, for example, becomes
            // -16776961, which ReadInt parses back.
            if (item.HasOwnFormatStyle)
            {
                e.SetAttributeValue("BarColor", item.FormatStyle.BackgroundStyle.Color.ToArgb());
                e.SetAttributeValue("BorderColor", item.FormatStyle.BorderStyle.Color.ToArgb());
                e.SetAttributeValue("TextColor", item.FormatStyle.ForegroundStyle.Color.ToArgb());
            }
            if (item.Properties.Count > 0)
            {
                XElement props = new XElement("Properties");
                // Each entry becomes a Property child holding the name, the full type name of the
                // value and its invariant text. A null value gets only a Name, and
                // ReadPropertyValue turns that back into null.
                foreach (KeyValuePair<string, object> p in item.Properties)
                {
                    XElement pe = new XElement("Property", new XAttribute("Name", p.Key));
                    if (p.Value != null)
                    {
                        pe.SetAttributeValue("Type", p.Value.GetType().FullName);
                        pe.SetAttributeValue("Value", Convert.ToString(p.Value, Inv));
                    }
                    props.Add(pe);
                }
                e.Add(props);
            }
        }

        /// <summary>
        /// Overwrites every shared field and uses fixed defaults for missing attributes. Key and
        /// Granularity are the exceptions: they keep the item's current value when their attribute
        /// is missing. Only the parent key is restored and the parent object is left unset.
        /// </summary>
        private static void ReadBase(XElement e, GanttItem item)
        {
            item.Key = ReadString(e, "Key", item.Key);
            item.Text = ReadString(e, "Text", "");
            item.Description = ReadString(e, "Description", "");
            string parentKey = ReadString(e, "ParentKey", null);
            // The parent link is cleared first, so an element without ParentKey leaves the item
            // with no parent.
            item.SetParentItemWithoutModifiedFlag(null);
            if (parentKey != null) item.SetParentKeyOnly(parentKey);
            item.Visible = ReadBool(e, "Visible", true);
            item.SetExpandedDirect(ReadBool(e, "Expanded", true));
            item.RowIndex = ReadInt(e, "RowIndex", 0);
            item.RowPosition = ReadInt(e, "RowPosition", 0);
            item.LockToRow = ReadBool(e, "LockToRow", false);
            item.SetSelectedWithoutList(ReadBool(e, "Selected", false));
            item.Granularity = ReadEnum(e, "Granularity", item.Granularity);
            // A style is built only when BarColor exists. The border colour falls back to blue and
            // the text colour to black when their own attributes are missing.
            if (e.Attribute("BarColor") != null)
            {
                BarFormatStyle style = new BarFormatStyle();
                style.BackgroundStyle.Color = Color.FromArgb(ReadInt(e, "BarColor", Color.Blue.ToArgb()));
                style.BorderStyle.Color = Color.FromArgb(ReadInt(e, "BorderColor", Color.Blue.ToArgb()));
                style.ForegroundStyle.Color = Color.FromArgb(ReadInt(e, "TextColor", Color.Black.ToArgb()));
                item.FormatStyle = style;
            }
            XElement props = e.Element("Properties");
            if (props != null)
            {
                foreach (XElement pe in props.Elements("Property"))
                {
                    string name = ReadString(pe, "Name", null);
                    // A Property without a Name is skipped. A repeated name replaces the earlier
                    // value, because the indexer assigns rather than adds.
                    if (name == null) continue;
                    item.Properties[name] = ReadPropertyValue(pe);
                }
            }
        }

        /// <summary>
        /// Rebuilds a typed value from the Type name that WriteBase wrote. Only the seven listed
        /// types are converted; any other type, or text that throws FormatException, comes back as
        /// the raw string. For example, Type "System.Int32" with Value "42" gives the int 42, and
        /// Type "System.Guid" gives the string. A missing Value returns null before Type is looked
        /// at.
        /// </summary>
        private static object ReadPropertyValue(XElement pe)
        {
            string value = ReadString(pe, "Value", null);
            string type = ReadString(pe, "Type", null);
            if (value == null) return null;
            try
            {
                switch (type)
                {
                    case "System.Int32": return int.Parse(value, Inv);
                    case "System.Int64": return long.Parse(value, Inv);
                    case "System.Double": return double.Parse(value, Inv);
                    case "System.Single": return float.Parse(value, Inv);
                    case "System.Decimal": return decimal.Parse(value, Inv);
                    case "System.Boolean": return bool.Parse(value);
                    case "System.DateTime": return DateTime.Parse(value, Inv);
                    default: return value;
                }
            }
            catch (FormatException)
            {
                return value;
            }
        }

        #endregion

        #region items

        /// <summary>
        /// Writes the base fields, then dates, tick counts and enums as attributes, then one
        /// Dependency child per relation and one Assignment child per resource. Constraint dates
        /// are written only when they differ from the open ends (MinValue for earliest, MaxValue
        /// for latest), and ReadTask restores those ends when the attribute is absent.
        /// </summary>
        internal static XElement WriteTask(TaskItem t)
        {
            XElement e = new XElement("Task");
            WriteBase(e, t);
            e.SetAttributeValue("StartDate", D(t.StartDate));
            e.SetAttributeValue("EndDate", D(t.EndDate));
            // Duration and Work are stored as raw tick counts, so no TimeSpan text format is
            // involved; one day is 864000000000 ticks.
            e.SetAttributeValue("Duration", t.Duration.Ticks);
            e.SetAttributeValue("Work", t.Work.Ticks);
            e.SetAttributeValue("TaskType", t.TaskType);
            e.SetAttributeValue("DurationType", t.DurationType);
            e.SetAttributeValue("IsMilestone", t.IsMilestone);
            e.SetAttributeValue("PercentDone", N(t.PercentDone));
            e.SetAttributeValue("Status", t.Status);
            e.SetAttributeValue("Priority", t.Priority);
            e.SetAttributeValue("Happiness", t.Happiness);
            e.SetAttributeValue("Estimated", t.Estimated);
            e.SetAttributeValue("ASAP", t.ASAP);
            if (t.CalendarKey != null) e.SetAttributeValue("CalendarKey", t.CalendarKey);
            if (t.EarliestStartDate != DateTime.MinValue) e.SetAttributeValue("EarliestStartDate", D(t.EarliestStartDate));
            if (t.LatestStartDate != DateTime.MaxValue) e.SetAttributeValue("LatestStartDate", D(t.LatestStartDate));
            if (t.EarliestEndDate != DateTime.MinValue) e.SetAttributeValue("EarliestEndDate", D(t.EarliestEndDate));
            if (t.LatestEndDate != DateTime.MaxValue) e.SetAttributeValue("LatestEndDate", D(t.LatestEndDate));
            foreach (TaskRelation rel in t.Dependencies)
            {
                e.Add(new XElement("Dependency",
                    new XAttribute("TaskKey", rel.TaskKey ?? ""),
                    new XAttribute("Type", rel.TaskRelationType),
                    new XAttribute("Mode", rel.TaskRelationMode),
                    new XAttribute("Delay", N(rel.DelayDays)),
                    new XAttribute("DelayType", rel.DelayDurationType)));
            }
            foreach (ResourceRelation rel in t.Resources)
            {
                e.Add(new XElement("Assignment",
                    new XAttribute("ResourceKey", rel.ResourceKey ?? ""),
                    new XAttribute("Unit", N(rel.Unit))));
            }
            return e;
        }

        /// <summary>
        /// Sets the task and duration types first, then start, end and duration through the direct
        /// setters, then the remaining fields, dependencies and assignments, and Work last. A
        /// missing start defaults to today and a missing end to the start. Duration defaults to end
        /// minus start, so an end 48 hours after the start gives 1728000000000 ticks.
        /// </summary>
        internal static TaskItem ReadTask(XElement e)
        {
            TaskItem t = new TaskItem(ReadEnum(e, "Granularity", Granularities.Day));
            ReadBase(e, t);
            t.TaskType = ReadEnum(e, "TaskType", TaskItem.TaskTypes.StaticTask);
            t.DurationType = ReadEnum(e, "DurationType", TaskItem.DurationTypes.FullWorkingDays);
            DateTime start = ReadDate(e, "StartDate", DateTime.Today);
            DateTime end = ReadDate(e, "EndDate", start);
            t.SetStartDateDirect(start);
            t.SetEndDateDirect(end);
            t.SetDurationDirect(TimeSpan.FromTicks(ReadLong(e, "Duration", (end - start).Ticks)));
            // Work is parsed now but held back until after the assignments are attached.
            long work = ReadLong(e, "Work", 0);
            t.IsMilestone = ReadBool(e, "IsMilestone", false);
            t.PercentDone = ReadDouble(e, "PercentDone", 0);
            t.Status = ReadEnum(e, "Status", TaskItem.TaskStates.Steady);
            t.Priority = ReadEnum(e, "Priority", TaskItem.TaskPriorities.Normal);
            t.Happiness = ReadEnum(e, "Happiness", TaskItem.TaskHappiness.neutral);
            t.Estimated = ReadBool(e, "Estimated", false);
            t.ASAP = ReadBool(e, "ASAP", false);
            t.CalendarKey = ReadString(e, "CalendarKey", null);
            t.EarliestStartDate = ReadDate(e, "EarliestStartDate", DateTime.MinValue);
            t.LatestStartDate = ReadDate(e, "LatestStartDate", DateTime.MaxValue);
            t.EarliestEndDate = ReadDate(e, "EarliestEndDate", DateTime.MinValue);
            t.LatestEndDate = ReadDate(e, "LatestEndDate", DateTime.MaxValue);
            foreach (XElement d in e.Elements("Dependency"))
            {
                TaskRelation rel = new TaskRelation();
                rel.TaskKey = ReadString(d, "TaskKey", null);
                rel.TaskRelationType = ReadEnum(d, "Type", TaskRelationTypes.EndStart);
                rel.TaskRelationMode = ReadEnum(d, "Mode", TaskRelationModes.Hard);
                rel.DelayDays = ReadDouble(d, "Delay", 0);
                rel.DelayDurationType = ReadEnum(d, "DelayType", TaskItem.DurationTypes.FullWorkingDays);
                // A Dependency without a TaskKey attribute is dropped, never added with a null
                // key.
                if (rel.TaskKey != null) t.Dependencies.Add(rel);
            }
            foreach (XElement a in e.Elements("Assignment"))
            {
                ResourceRelation rel = new ResourceRelation();
                rel.ResourceKey = ReadString(a, "ResourceKey", null);
                rel.Unit = ReadDouble(a, "Unit", 1);
                // An assignment with a missing Unit counts as 1, and one without a ResourceKey
                // attribute is dropped.
                if (rel.ResourceKey != null) t.Resources.Add(rel);
            }
            // Work is restored only for FixedWork tasks with a positive tick count.
            if (work > 0 && t.TaskType == TaskItem.TaskTypes.FixedWork) t.SetWorkDirect(TimeSpan.FromTicks(work));
            // Clears whatever modified state the setters above raised, so a freshly loaded task
            // reads as unchanged.
            t.ResetModified();
            return t;
        }

        /// <summary>
        /// A group carries only the shared fields.
        /// </summary>
        internal static XElement WriteGroup(GroupItem g)
        {
            XElement e = new XElement("Group");
            WriteBase(e, g);
            return e;
        }

        internal static GroupItem ReadGroup(XElement e)
        {
            GroupItem g = new GroupItem(ReadEnum(e, "Granularity", Granularities.Day));
            ReadBase(e, g);
            g.ResetModified();
            return g;
        }

        /// <summary>
        /// Skills are written by key only, as empty Skill children; their text and description are
        /// in the separate elements that WriteSkill builds.
        /// </summary>
        internal static XElement WriteResource(ResourceItem r)
        {
            XElement e = new XElement("Resource");
            WriteBase(e, r);
            e.SetAttributeValue("Role", r.Role);
            e.SetAttributeValue("CostPerHour", N(r.CostPerHour));
            e.SetAttributeValue("MaxUnits", N(r.MaxUnits));
            if (r.CalendarKey != null) e.SetAttributeValue("CalendarKey", r.CalendarKey);
            e.SetAttributeValue("CalendarCombination", r.TaskCalendarCombinationMode);
            foreach (string key in r.Skills.Keys)
            {
                e.Add(new XElement("Skill", new XAttribute("Key", key)));
            }
            return e;
        }

        /// <summary>
        /// Each Skill key is looked up in skills. A null collection, a missing key or a key that is
        /// not found drops that skill silently.
        /// </summary>
        internal static ResourceItem ReadResource(XElement e, SkillItemCollection skills)
        {
            ResourceItem r = new ResourceItem();
            ReadBase(e, r);
            r.Role = ReadString(e, "Role", "");
            r.CostPerHour = ReadDouble(e, "CostPerHour", 0);
            r.MaxUnits = ReadDouble(e, "MaxUnits", 1);
            r.CalendarKey = ReadString(e, "CalendarKey", null);
            r.TaskCalendarCombinationMode = ReadEnum(e, "CalendarCombination", TaskCalendarCombinationModes.Intersection);
            foreach (XElement s in e.Elements("Skill"))
            {
                string key = ReadString(s, "Key", null);
                SkillItem skill = skills == null || key == null ? null : skills.FindItemByKey(key);
                if (skill != null) r.Skills.Add(skill);
            }
            r.ResetModified();
            return r;
        }

        internal static XElement WriteSkill(SkillItem s)
        {
            // A skill is all attributes and has none of the shared item fields.
            return new XElement("Skill", new XAttribute("Key", s.Key), new XAttribute("Text", s.Text), new XAttribute("Description", s.Description));
        }

        internal static SkillItem ReadSkill(XElement e)
        {
            SkillItem s = new SkillItem(ReadString(e, "Text", ""));
            // When Key is missing, the key the constructor assigned is kept.
            s.Key = ReadString(e, "Key", s.Key);
            s.Description = ReadString(e, "Description", "");
            s.ResetModified();
            return s;
        }

        /// <summary>
        /// When WorkingDays is set, each of the seven DayOfWeek values gets a Day child, Sunday
        /// first, with an Hours child only when that day returns hours. Each exception keeps its
        /// range, its working flag, its text and optional hours.
        /// </summary>
        internal static XElement WriteCalendar(Calendar c)
        {
            XElement e = new XElement("Calendar",
                new XAttribute("Key", c.Key),
                new XAttribute("Text", c.Text),
                new XAttribute("Description", c.Description),
                new XAttribute("IsResourceCalendar", c.IsResourceCalendar));
            if (c.InheritedCalendarKey != null) e.SetAttributeValue("InheritedCalendarKey", c.InheritedCalendarKey);
            if (c.WorkingDays != null)
            {
                XElement week = new XElement("WorkingDays");
                foreach (DayOfWeek d in Enum.GetValues(typeof(DayOfWeek)))
                {
                    XElement day = new XElement("Day", new XAttribute("DayOfWeek", d), new XAttribute("Working", c.WorkingDays.IsWorkingDay(d)));
                    WorkingHourCollection hours = c.WorkingDays.WorkingHours(d);
                    if (hours != null) WriteHours(day, hours);
                    week.Add(day);
                }
                e.Add(week);
            }
            if (c.Exceptions != null)
            {
                XElement exceptions = new XElement("Exceptions");
                foreach (CalendarException ex in c.Exceptions)
                {
                    XElement xe = new XElement("Exception",
                        new XAttribute("StartDate", D(ex.StartDate)),
                        new XAttribute("EndDate", D(ex.EndDate)),
                        new XAttribute("Working", ex.IsWorking),
                        new XAttribute("Text", ex.Text));
                    if (ex.WorkingHours != null) WriteHours(xe, ex.WorkingHours);
                    exceptions.Add(xe);
                }
                e.Add(exceptions);
            }
            return e;
        }

        private static void WriteHours(XElement parent, WorkingHourCollection hours)
        {
            XElement h = new XElement("Hours");
            foreach (WorkingHour wh in hours)
            {
                // Each working hour becomes a Span whose From and To are written with N.
                h.Add(new XElement("Span", new XAttribute("From", N(wh.StartHour)), new XAttribute("To", N(wh.EndHour))));
            }
            parent.Add(h);
        }

        /// <summary>
        /// Returns null when there is no Hours child, which is how WriteCalendar marks a day or
        /// exception without hours. An Hours child with no spans gives an empty collection, and a
        /// missing From or To reads as 0.
        /// </summary>
        private static WorkingHourCollection ReadHours(XElement parent)
        {
            XElement h = parent.Element("Hours");
            if (h == null) return null;
            WorkingHourCollection hours = new WorkingHourCollection();
            foreach (XElement span in h.Elements("Span"))
            {
                hours.Add(ReadDouble(span, "From", 0), ReadDouble(span, "To", 0));
            }
            return hours;
        }

        /// <summary>
        /// Rebuilds the calendar and replaces WorkingDays and Exceptions only when their elements
        /// exist. A Day without a DayOfWeek is treated as Monday, and days are applied in document
        /// order.
        /// </summary>
        internal static Calendar ReadCalendar(XElement e)
        {
            Calendar c = new Calendar(ReadString(e, "Text", ""));
            c.Key = ReadString(e, "Key", c.Key);
            c.Description = ReadString(e, "Description", "");
            c.IsResourceCalendar = ReadBool(e, "IsResourceCalendar", false);
            c.InheritedCalendarKey = ReadString(e, "InheritedCalendarKey", null);
            XElement week = e.Element("WorkingDays");
            if (week != null)
            {
                WorkingDays wd = new WorkingDays();
                foreach (XElement day in week.Elements("Day"))
                {
                    DayOfWeek d = ReadEnum(day, "DayOfWeek", DayOfWeek.Monday);
                    wd.SetWorkingDay(d, ReadBool(day, "Working", false));
                    wd.SetWorkingHours(d, ReadHours(day));
                }
                c.WorkingDays = wd;
            }
            XElement exceptions = e.Element("Exceptions");
            if (exceptions != null)
            {
                CalendarExceptionCollection list = new CalendarExceptionCollection();
                foreach (XElement xe in exceptions.Elements("Exception"))
                {
                    // Missing exception dates default to today, so a bare Exception element covers
                    // today only.
                    CalendarException ex = new CalendarException(ReadDate(xe, "StartDate", DateTime.Today), ReadDate(xe, "EndDate", DateTime.Today), ReadBool(xe, "Working", false));
                    ex.Text = ReadString(xe, "Text", "");
                    ex.WorkingHours = ReadHours(xe);
                    list.Add(ex);
                }
                c.Exceptions = list;
            }
            // Clears the modified state raised while the calendar was being filled.
            c.ResetModified();
            return c;
        }

        #endregion
    }
}
