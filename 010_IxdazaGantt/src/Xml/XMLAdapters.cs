/*
 * Reads and writes chart data as XML with LINQ to XML. The base class parses calendars, skills,
 * resources, groups and tasks into lists through XmlItemSerializer. XMLProjectAdapter writes a
 * whole project and, after SetXML, either replaces the chart's data (FinalizeDeserialization) or
 * merges into it (FinalizeDifferentialLoad). XMLClipboardAdapter gathers items to copy and writes
 * them under a clipboard root; its SetXML returns a new adapter whose PasteClipboardData adds them
 * with fresh keys. The finalize and paste methods work on the lists SetXML filled, so SetXML has
 * to run first; each then adds items with layout suspended and links them through LinkChart.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Base of the XML adapters: the chart they work for and the items read from XML.
    /// </summary>
    public abstract class XMLAdapterBase
    {
        /// <summary>
        /// The chart used when writing XML and when resolving skills and copied bars; the finalize
        /// and paste methods take their target chart as an argument instead.
        /// </summary>
        protected Gantt m_GanttControl;
        /// <summary>
        /// Filled in document order by ReadItems and emptied at its start, so each read replaces
        /// what an earlier read left.
        /// </summary>
        protected readonly List<Calendar> m_Calendars = new List<Calendar>();
        protected readonly List<SkillItem> m_Skills = new List<SkillItem>();
        protected readonly List<ResourceItem> m_Resources = new List<ResourceItem>();
        protected readonly List<GroupItem> m_Groups = new List<GroupItem>();
        protected readonly List<TaskItem> m_Tasks = new List<TaskItem>();

        protected XMLAdapterBase(Gantt ganttControl)
        {
            m_GanttControl = ganttControl;
        }

        public Gantt GanttControl
        {
            get { return m_GanttControl; }
        }

        /// <summary>
        /// Reads an XML text; returns an adapter holding the items read.
        /// </summary>
        public abstract XMLAdapterBase SetXML(string xml);

        protected void ReadItems(XElement root)
        {
            m_Calendars.Clear();
            m_Skills.Clear();
            m_Resources.Clear();
            m_Groups.Clear();
            m_Tasks.Clear();
            XElement list;
            if ((list = root.Element("Calendars")) != null)
            {
                // A missing section element is skipped, so XML without a Calendars element reads
                // as zero calendars; the same holds for the other sections.
                foreach (XElement e in list.Elements("Calendar")) m_Calendars.Add(XmlItemSerializer.ReadCalendar(e));
            }
            // A lookup used only by ReadResource. XML skills go in first, so a key present both in
            // the XML and in the chart resolves to the XML skill.
            SkillItemCollection skills = new SkillItemCollection();
            if ((list = root.Element("Skills")) != null)
            {
                foreach (XElement e in list.Elements("Skill"))
                {
                    SkillItem s = XmlItemSerializer.ReadSkill(e);
                    m_Skills.Add(s);
                    skills.Add(s);
                }
            }
            // Resources may name skills of the chart that are not in the XML.
            if (m_GanttControl != null)
            {
                foreach (SkillItem s in m_GanttControl.Skills)
                {
                    // Chart skills are added only under keys the XML did not use, so no key
                    // appears twice.
                    if (!skills.ContainsKey(s.Key)) skills.Add(s);
                }
            }
            if ((list = root.Element("Resources")) != null)
            {
                foreach (XElement e in list.Elements("Resource")) m_Resources.Add(XmlItemSerializer.ReadResource(e, skills));
            }
            if ((list = root.Element("Groups")) != null)
            {
                foreach (XElement e in list.Elements("Group")) m_Groups.Add(XmlItemSerializer.ReadGroup(e));
            }
            if ((list = root.Element("Tasks")) != null)
            {
                foreach (XElement e in list.Elements("Task")) m_Tasks.Add(XmlItemSerializer.ReadTask(e));
            }
            // Emptied once resources are read, since it served only as a lookup; the read skills
            // stay in m_Skills.
            skills.Clear(false);
        }

        /// <summary>
        /// Links the items added to the chart to their groups, resources and calendars.
        /// </summary>
        protected static void LinkChart(Gantt gantt)
        {
            // Runs in a fixed order: calendars and skills, then groups, resources and tasks.
            gantt.CalendarList.FinalizeDeSerialization(gantt);
            gantt.Skills.FinalizeDeSerialization(gantt);
            gantt.Groups.FinalizeDeSerialization(gantt);
            gantt.Resources.FinalizeDeSerialization(gantt);
            gantt.Tasks.FinalizeDeSerialization(gantt);
        }
    }

    /// <summary>
    /// Saves a whole project (project data, calendars, skills, resources, groups and tasks) as
    /// XML and loads it again, replacing the chart's data or merging it in.
    /// </summary>
    public class XMLProjectAdapter : XMLAdapterBase
    {
        private const string RootName = "IxdazaGantt";
        private const string KSRootName = "KSGantt";

        private XElement m_ProjectElement;

        public XMLProjectAdapter(Gantt ganttControl)
            : base(ganttControl)
        {
        }

        /// <summary>
        /// The chart's data as XML; KSVersion writes the root under its KS name.
        /// </summary>
        public string GetXML(bool KSVersion)
        {
            Gantt g = m_GanttControl;
            // Either root name is accepted again by SetXML.
            XElement root = new XElement(KSVersion ? KSRootName : RootName, new XAttribute("Version", 2));
            // Project text fields go straight into attributes; the dates go through
            // XmlItemSerializer.D and Granularity is written by its enum name.
            clsProject p = g.Project;
            root.Add(new XElement("Project",
                new XAttribute("Text", p.Text),
                new XAttribute("Description", p.Description),
                new XAttribute("Manager", p.Manager),
                new XAttribute("Company", p.Company),
                new XAttribute("Granularity", g.Granularity),
                new XAttribute("StartDate", XmlItemSerializer.D(g.StartDate)),
                new XAttribute("EndDate", XmlItemSerializer.D(g.EndDate)),
                new XAttribute("NewTaskCount", g.NewTaskCount)));
            XElement calendars = new XElement("Calendars");
            foreach (Calendar c in g.CalendarList) calendars.Add(XmlItemSerializer.WriteCalendar(c));
            root.Add(calendars);
            XElement skills = new XElement("Skills");
            foreach (SkillItem s in g.Skills) skills.Add(XmlItemSerializer.WriteSkill(s));
            root.Add(skills);
            XElement resources = new XElement("Resources");
            foreach (ResourceItem r in g.Resources) resources.Add(XmlItemSerializer.WriteResource(r));
            root.Add(resources);
            XElement groups = new XElement("Groups");
            foreach (GroupItem gr in g.Groups) groups.Add(XmlItemSerializer.WriteGroup(gr));
            root.Add(groups);
            XElement tasks = new XElement("Tasks");
            foreach (TaskItem t in g.Tasks) tasks.Add(XmlItemSerializer.WriteTask(t));
            root.Add(tasks);
            return new XDocument(new XDeclaration("1.0", "utf-8", null), root).ToString();
        }

        public override XMLAdapterBase SetXML(string xml)
        {
            return SetXML(xml, false);
        }

        /// <summary>
        /// Reads a project XML (either root name is accepted).
        /// </summary>
        public XMLAdapterBase SetXML(string xml, bool KSVersion)
        {
            // Malformed text throws from XDocument.Parse before any list is cleared; a wrong root
            // throws FormatException, also before ReadItems.
            XDocument doc = XDocument.Parse(xml);
            XElement root = doc.Root;
            if (root == null || (root.Name.LocalName != RootName && root.Name.LocalName != KSRootName))
            {
                throw new FormatException(Properties.Resources.Message_NotAGanttFile);
            }
            ReadItems(root);
            // Kept for ApplyProject; null when the XML has no Project element, which leaves the
            // project values as they are.
            m_ProjectElement = root.Element("Project");
            return this;
        }

        /// <summary>
        /// Replaces the chart's data with the data read.
        /// </summary>
        public void FinalizeDeserialization(Gantt gantt)
        {
            // Layout stays suspended for the whole replacement and is resumed in finally even if a
            // step throws; RaiseItemsChanged runs only when every step succeeded.
            gantt.SuspendItemLayout();
            try
            {
                gantt.ClearData();
                foreach (Calendar c in m_Calendars)
                {
                    // Calendars that ClearData left in the chart are updated in place through
                    // Assign when the XML has the same key; the others are added.
                    Calendar existing = gantt.CalendarList.FindItemByKey(c.Key);
                    if (existing != null) existing.Assign(c);
                    else gantt.CalendarList.Add(c);
                }
                // Skills are added directly, with no key check, since the chart was just cleared.
                foreach (SkillItem s in m_Skills) gantt.Skills.Add(s);
                foreach (GroupItem g in m_Groups) gantt.Groups.Add(g);
                foreach (ResourceItem r in m_Resources) gantt.Resources.Add(r);
                foreach (TaskItem t in m_Tasks) gantt.Tasks.Add(t);
                // Links are made after every item is in the chart, so references among read items
                // can be resolved whatever their order in the XML.
                LinkChart(gantt);
                ApplyProject(gantt);
                gantt.RebuildSelectedItems();
                gantt.AutoMoveItemsUpdate();
                // The loaded data becomes the new baseline: undo history is cleared and the
                // modified flag reset, whereas the merge below marks the chart modified.
                gantt.CalcParams(true);
                gantt.HistoryClear();
                gantt.ResetModified();
            }
            finally
            {
                gantt.ResumeItemLayout();
            }
            gantt.RaiseItemsChanged();
        }

        /// <summary>
        /// Merges the data read into the chart: items with a known key replace the chart's item,
        /// the others are added; nothing is removed.
        /// </summary>
        public void FinalizeDifferentialLoad(Gantt gantt)
        {
            gantt.SuspendItemLayout();
            try
            {
                foreach (Calendar c in m_Calendars)
                {
                    Calendar existing = gantt.CalendarList.FindItemByKey(c.Key);
                    if (existing != null) existing.Assign(c);
                    else gantt.CalendarList.Add(c);
                }
                foreach (SkillItem s in m_Skills)
                {
                    SkillItem existing = gantt.Skills.FindItemByKey(s.Key);
                    // A known skill takes only the read text; the read SkillItem object itself is
                    // not added.
                    if (existing != null) existing.Text = s.Text;
                    else gantt.Skills.Add(s);
                }
                // Groups, resources and tasks with a matching key are replaced by the read object
                // in the same collection position; nothing is removed.
                Replace(gantt.Groups, m_Groups);
                Replace(gantt.Resources, m_Resources);
                Replace(gantt.Tasks, m_Tasks);
                LinkChart(gantt);
                gantt.AutoMoveItemsUpdate();
                gantt.CalcParams(true);
                gantt.SetModified();
            }
            finally
            {
                gantt.ResumeItemLayout();
            }
            gantt.RaiseItemsChanged();
        }

        /// <summary>
        /// Example: chart tasks A and B, read tasks B' and C, give A, B', C, with B' at B's old
        /// index.
        /// </summary>
        private static void Replace<T>(BaseItemCollection<T> target, List<T> items) where T : GanttItem
        {
            foreach (T item in items)
            {
                int index = target.IndexOfKey(item.Key);
                if (index >= 0) target[index] = item;
                else target.Add(item);
            }
        }

        private void ApplyProject(Gantt gantt)
        {
            XElement e = m_ProjectElement;
            if (e == null) return;
            clsProject p = gantt.Project;
            p.Text = XmlItemSerializer.ReadString(e, "Text", "");
            p.Description = XmlItemSerializer.ReadString(e, "Description", "");
            p.Manager = XmlItemSerializer.ReadString(e, "Manager", "");
            p.Company = XmlItemSerializer.ReadString(e, "Company", "");
            // A missing Granularity keeps the chart's value; a missing NewTaskCount gives 0.
            gantt.Granularity = XmlItemSerializer.ReadEnum(e, "Granularity", gantt.Granularity);
            gantt.NewTaskCount = XmlItemSerializer.ReadInt(e, "NewTaskCount", 0);
            DateTime start = XmlItemSerializer.ReadDate(e, "StartDate", DateTime.MinValue);
            DateTime end = XmlItemSerializer.ReadDate(e, "EndDate", DateTime.MinValue);
            // The range is applied only when a start was read and the end is strictly later; equal
            // dates or a missing start leave the chart's range unchanged.
            if (start != DateTime.MinValue && end > start) gantt.SetStartAndEndDate(start, end);
        }
    }

    /// <summary>
    /// Copies items (with the groups' children) to the clipboard as XML and pastes them back as
    /// new items with new keys: links among the pasted items follow the new keys, links to items
    /// still in the chart are kept, others are dropped.
    /// </summary>
    public class XMLClipboardAdapter : XMLAdapterBase
    {
        private const string RootName = "IxdazaGanttClipboard";
        private Gantt.ViewModes m_ViewMode = Gantt.ViewModes.Tasks;
        private string m_CopyOfPrefixString = "";
        private readonly List<GanttItem> m_Items = new List<GanttItem>();

        public XMLClipboardAdapter(Gantt ganttControl)
            : base(ganttControl)
        {
        }

        /// <summary>
        /// View the items were copied in.
        /// </summary>
        public Gantt.ViewModes ViewMode
        {
            get { return m_ViewMode; }
            set { m_ViewMode = value; }
        }

        /// <summary>
        /// Put in front of the text of a pasted item whose original is still in the chart.
        /// </summary>
        public string CopyOfPrefixString
        {
            get { return m_CopyOfPrefixString; }
            set { m_CopyOfPrefixString = value ?? ""; }
        }

        /// <summary>
        /// Adds items to copy; a group brings its children along.
        /// </summary>
        public void AddGanttItemCollection(IEnumerable<GanttItem> items)
        {
            if (items == null) return;
            foreach (GanttItem item in items) AddItem(item, 0);
        }

        private void AddItem(GanttItem item, int depth)
        {
            // Null items and items already gathered are skipped, and nesting deeper than 1000
            // levels stops the recursion.
            if (item == null || m_Items.Contains(item) || depth > 1000) return;
            // A resource header bar stands for its resource; a bar copy for its task.
            TaskItem t = item as TaskItem;
            // A task that is not in the chart's task list is a display bar: a resource header
            // stands for its resource, any other bar is looked up by key among the real tasks, and
            // it is dropped if nothing is found.
            if (t != null && m_GanttControl != null && !m_GanttControl.Tasks.Contains(t))
            {
                if (t.IsResourceHeaderItem)
                {
                    item = t.ParentItem as ResourceItem;
                    if (item == null) return;
                }
                else
                {
                    item = m_GanttControl.Tasks.FindItemByKey(t.Key);
                    if (item == null) return;
                }
                // The duplicate check runs again on the substituted item, so a bar and its task
                // are written once.
                if (m_Items.Contains(item)) return;
            }
            m_Items.Add(item);
            GroupItem g = item as GroupItem;
            // ItemType must also be GroupItem, so an object that casts to GroupItem but reports
            // another item type brings no children.
            if (g != null && g.ItemType == GanttItemType.GroupItem)
            {
                foreach (GanttItem child in g.ChildItems) AddItem(child, depth + 1);
            }
        }

        public int Count
        {
            get { return m_Items.Count; }
        }

        /// <summary>
        /// The copied items as XML, or an empty string when there are none.
        /// </summary>
        public string GetXML()
        {
            // With nothing gathered no root element is written at all.
            if (m_Items.Count == 0) return "";
            XElement root = new XElement(RootName, new XAttribute("ViewMode", m_ViewMode));
            XElement resources = new XElement("Resources");
            XElement groups = new XElement("Groups");
            XElement tasks = new XElement("Tasks");
            foreach (GanttItem item in m_Items)
            {
                // Items of any other ItemType are not written.
                switch (item.ItemType)
                {
                    case GanttItemType.TaskItem: tasks.Add(XmlItemSerializer.WriteTask((TaskItem)item)); break;
                    case GanttItemType.GroupItem: groups.Add(XmlItemSerializer.WriteGroup((GroupItem)item)); break;
                    case GanttItemType.ResourceItem: resources.Add(XmlItemSerializer.WriteResource((ResourceItem)item)); break;
                }
            }
            // Empty sections are still written, so a read finds all three elements.
            root.Add(resources, groups, tasks);
            return root.ToString();
        }

        public override XMLAdapterBase SetXML(string xml)
        {
            // XElement.Parse throws on malformed text; a different root name throws
            // FormatException.
            XElement root = XElement.Parse(xml);
            if (root.Name.LocalName != RootName) throw new FormatException(Properties.Resources.Message_NotGanttClipboardData);
            // The data is read into a new adapter, so this one's gathered items stay as they are;
            // only the chart carries over, and the new adapter starts with an empty
            // CopyOfPrefixString.
            XMLClipboardAdapter adapter = new XMLClipboardAdapter(m_GanttControl);
            // A missing ViewMode attribute falls back to Tasks.
            adapter.m_ViewMode = XmlItemSerializer.ReadEnum(root, "ViewMode", Gantt.ViewModes.Tasks);
            adapter.ReadItems(root);
            return adapter;
        }

        /// <summary>
        /// Adds the items read to the chart as new items and selects them.
        /// </summary>
        public void PasteClipboardData(Gantt gantt)
        {
            Dictionary<string, string> newKeys = new Dictionary<string, string>();
            // Every read key is mapped to a fresh GUID before any item changes, so parent keys and
            // relations can be redirected: a group "g1" and a task whose parent is "g1" both end
            // up with the same new key.
            foreach (GanttItem item in AllRead()) newKeys[item.Key] = Guid.NewGuid().ToString();

            gantt.SuspendItemLayout();
            try
            {
                gantt.SelectNone();
                List<GanttItem> pasted = new List<GanttItem>();
                // Groups are added first, then resources, then tasks, the same order AllRead uses.
                foreach (GroupItem g in m_Groups)
                {
                    Prepare(gantt, g, newKeys);
                    gantt.AddGroup(g);
                    pasted.Add(g);
                }
                foreach (ResourceItem r in m_Resources)
                {
                    Prepare(gantt, r, newKeys);
                    gantt.AddResource(r);
                    pasted.Add(r);
                }
                foreach (TaskItem t in m_Tasks)
                {
                    Prepare(gantt, t, newKeys);
                    // The loop runs over a copy because it removes from Dependencies. A link to a
                    // pasted task takes the new key, a link to a task still in the chart is kept,
                    // and any other link is removed.
                    foreach (TaskRelation rel in new List<TaskRelation>(t.Dependencies))
                    {
                        string key;
                        if (rel.TaskKey != null && newKeys.TryGetValue(rel.TaskKey, out key)) rel.TaskKey = key;
                        else if (rel.TaskKey == null || !gantt.Tasks.ContainsKey(rel.TaskKey)) t.Dependencies.Remove(rel);
                    }
                    // Resource assignments follow the same three cases as the dependencies above.
                    foreach (ResourceRelation rel in new List<ResourceRelation>(t.Resources))
                    {
                        string key;
                        if (rel.ResourceKey != null && newKeys.TryGetValue(rel.ResourceKey, out key)) rel.ResourceKey = key;
                        else if (rel.ResourceKey == null || !gantt.Resources.ContainsKey(rel.ResourceKey)) t.Resources.Remove(rel);
                    }
                    // A calendar key the chart does not know is cleared.
                    if (t.CalendarKey != null && gantt.CalendarList.FindItemByKey(t.CalendarKey) == null) t.CalendarKey = null;
                    gantt.AddTask(t);
                    pasted.Add(t);
                }
                // Linking runs after every pasted item is in the chart, so links among them
                // resolve.
                LinkChart(gantt);
                foreach (GanttItem item in pasted)
                {
                    // Each pasted item's flag is first cleared without touching the selection
                    // list, then Selected is set to true through its setter.
                    item.SetSelectedWithoutList(false);
                    item.Selected = true;
                }
                gantt.AutoMoveItemsUpdate();
                // Resource bars are rebuilt only when the chart shows the resource view.
                if (gantt.ViewMode == Gantt.ViewModes.Resources) gantt.CreateResourceBars();
            }
            finally
            {
                gantt.ResumeItemLayout();
            }
        }

        /// <summary>
        /// Yields groups, then resources, then tasks, covering every read item so that each key
        /// gets a mapping.
        /// </summary>
        private IEnumerable<GanttItem> AllRead()
        {
            foreach (GroupItem g in m_Groups) yield return g;
            foreach (ResourceItem r in m_Resources) yield return r;
            foreach (TaskItem t in m_Tasks) yield return t;
        }

        /// <summary>
        /// Gives a read item its new key, its new parent key and, when its original is still in
        /// the chart, the copy prefix.
        /// </summary>
        private void Prepare(Gantt gantt, GanttItem item, Dictionary<string, string> newKeys)
        {
            // Checked with the old key before it is replaced. Example: with prefix "Copy of ", a
            // pasted "Design" whose original is still in the chart becomes "Copy of Design"; with
            // an empty prefix the text stays as it is.
            bool originalExists = gantt.Tasks.ContainsKey(item.Key) || gantt.Groups.ContainsKey(item.Key) || gantt.Resources.ContainsKey(item.Key);
            if (originalExists && m_CopyOfPrefixString.Length > 0) item.Text = m_CopyOfPrefixString + item.Text;
            // newKeys holds an entry for every read item, so the lookup by the old key finds it.
            item.Key = newKeys[item.Key];
            string parentKey = item.ParentKey;
            if (parentKey != null)
            {
                string mapped;
                // A parent that is also being pasted gets its new key, a parent still in the chart
                // is kept, and any other parent key is cleared.
                if (newKeys.TryGetValue(parentKey, out mapped)) item.SetParentKeyOnly(mapped);
                else if (GroupItem.FindGroupOrResource(gantt, parentKey) == null) item.SetParentKeyOnly(null);
            }
            item.GanttControl = gantt;
        }
    }
}
