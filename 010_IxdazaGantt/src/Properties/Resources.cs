/*
 * Serves the control's display texts and icons through static properties. Each text property
 * passes its own name as the key to GetString, which reads it from the ResourceManager in the
 * culture held in Culture and falls back to the key itself when the entry is absent. Each icon
 * property passes its name to GetIcon, which builds a transparent 16x16 icon the first time a name
 * is asked for, keeps it in a locked dictionary and returns that same instance afterwards.
 * CreateBlankIcon assembles each icon as an in-memory .ico stream, and CreateBlankBitmap does the
 * same job for bitmaps of any size. Nothing has to be called first, because the resource manager
 * and the icons are both created on first use.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Resources;

namespace Ixdaza.Gantt.Properties
{
    /// <summary>
    /// Texts and images of the control. The texts come from Properties/Resources.resx (the
    /// "Enum_" entries hold the display names of enum members, separated by '|'); the icons
    /// are blank 16x16 placeholders.
    /// </summary>
    public static class Resources
    {
        /// <summary>
        /// Stays null until ResourceManager is first read, then holds the one manager that all
        /// later reads reuse.
        /// </summary>
        private static ResourceManager s_ResourceManager;
        /// <summary>
        /// Null by default, and ResourceManager.GetString treats a null culture as the current UI
        /// culture.
        /// </summary>
        private static CultureInfo s_Culture;
        /// <summary>
        /// Built icons keyed by the exact property name, compared case-sensitively. GetIcon also
        /// locks on this object, and it is the only code that reads or writes the dictionary.
        /// </summary>
        private static readonly Dictionary<string, Icon> s_Icons = new Dictionary<string, Icon>();

        /// <summary>
        /// The base name must match the resource the .resx is embedded as in this assembly. If no
        /// such resource exists, GetString fails with MissingManifestResourceException instead of
        /// falling back to the key.
        /// </summary>
        public static ResourceManager ResourceManager
        {
            get
            {
                // Built on the first call; every later call returns the same instance.
                if (s_ResourceManager == null)
                {
                    s_ResourceManager = new ResourceManager("Ixdaza.Gantt.Properties.Resources", typeof(Resources).Assembly);
                }
                return s_ResourceManager;
            }
        }

        /// <summary>
        /// Culture the texts are read in (null: the current UI culture).
        /// </summary>
        public static CultureInfo Culture
        {
            get { return s_Culture; }
            // A change affects every text read afterwards, because GetString looks the text up
            // again on each property read and keeps no copy. Icons do not depend on the culture.
            // Setting null goes back to the current UI culture.
            set { s_Culture = value; }
        }

        /// <summary>
        /// All text properties go through here, so the lookup culture and the fallback rule are
        /// applied in this one place.
        /// </summary>
        private static string GetString(string name)
        {
            // A key with no entry returns null, and the key itself is then returned, so callers
            // never receive null. For example, if "ButtonAdd" has no entry, the button shows the
            // text "ButtonAdd" instead of being blank.
            return ResourceManager.GetString(name, s_Culture) ?? name;
        }

        /// <summary>
        /// A blank (fully transparent) 16x16 icon, built once per name.
        /// </summary>
        private static Icon GetIcon(string name)
        {
            // The lock makes the lookup and the insert one step. Without it, two threads asking
            // for the same name at once could both miss, and the second Add would throw on the
            // duplicate key.
            lock (s_Icons)
            {
                Icon icon;
                // On a miss, the icon is built and stored so every later call for this name gets
                // this same object. The cache owns it, so a caller that disposes the returned icon
                // leaves a disposed object for all later callers.
                if (!s_Icons.TryGetValue(name, out icon))
                {
                    // Every name gets identical blank content. The names only keep separate
                    // instances apart.
                    icon = CreateBlankIcon(16);
                    s_Icons.Add(name, icon);
                }
                // Returned from inside the lock, so the caller never sees a name that is in the
                // dictionary without its icon.
                return icon;
            }
        }

        /// <summary>
        /// A blank image of the given size (transparent).
        /// </summary>
        public static Bitmap CreateBlankBitmap(int width, int height)
        {
            // Each side is clamped to at least 1 because Bitmap rejects zero or negative sizes, so
            // CreateBlankBitmap(0, -5) returns a 1x1 image. The pixel format has an alpha channel,
            // so the image can hold transparency.
            return new Bitmap(Math.Max(1, width), Math.Max(1, height), System.Drawing.Imaging.PixelFormat.Format32bppArgb);
        }

        /// <summary>
        /// Builds an .ico image (one 32-bit size x size entry, all pixels transparent) in memory.
        /// </summary>
        private static Icon CreateBlankIcon(int size)
        {
            // For size 16: 16 * 16 pixels at 4 bytes each gives 1024 pixel bytes.
            int pixelBytes = size * size * 4;
            // The AND mask has 1 bit per pixel, and each row is padded to whole 32-bit words. For
            // size 16, (16 + 31) / 32 = 1 word, which is 4 bytes per row.
            int maskStride = ((size + 31) / 32) * 4;
            // For size 16: 16 rows of 4 bytes gives 64 mask bytes.
            int maskBytes = maskStride * size;
            // The image data is the 40-byte BITMAPINFOHEADER plus the pixels plus the mask: 40 +
            // 1024 + 64 = 1128 bytes for size 16. This total goes into the directory entry below.
            int dibSize = 40 + pixelBytes + maskBytes;
            using (MemoryStream ms = new MemoryStream())
            using (BinaryWriter w = new BinaryWriter(ms))
            {
                // ICONDIR
                w.Write((short)0);
                // Type 1 marks the file as an icon. The reserved word written just before it must
                // be 0.
                w.Write((short)1);
                // The file holds one image, so exactly one directory entry follows.
                w.Write((short)1);
                // ICONDIRENTRY
                w.Write((byte)size);
                // Width (the line above) and height are single bytes, so only sizes up to 255 fit.
                // GetIcon passes 16.
                w.Write((byte)size);
                // A palette count of 0, since 32-bit pixels carry their own colour.
                w.Write((byte)0);
                // Reserved byte, must be 0.
                w.Write((byte)0);
                // One colour plane and 32 bits per pixel, the same values repeated in the header
                // below.
                w.Write((short)1);
                w.Write((short)32);
                // Byte count of the image data: 1128 for size 16.
                w.Write(dibSize);
                // Offset of the image data from the start of the stream: the 6-byte ICONDIR plus
                // one 16-byte entry gives 22.
                w.Write(6 + 16);
                // BITMAPINFOHEADER (height counts image and mask)
                w.Write(40);
                w.Write(size);
                // The height is doubled (32 for size 16) because the icon format stacks the colour
                // pixels and the AND mask in one bitmap.
                w.Write(size * 2);
                // Planes and bit depth, which must agree with the directory entry above.
                w.Write((short)1);
                w.Write((short)32);
                // Compression 0 means uncompressed pixels.
                w.Write(0);
                // Image size without the header: 1024 + 64 = 1088 for size 16.
                w.Write(pixelBytes + maskBytes);
                // Resolution and colour counts are left at 0.
                w.Write(0);
                w.Write(0);
                w.Write(0);
                w.Write(0);
                // pixels: all transparent
                w.Write(new byte[pixelBytes]);
                // AND mask: all set (transparent)
                byte[] mask = new byte[maskBytes];
                // Every mask bit is set to 1, which marks every pixel transparent in addition to
                // the zero alpha of the pixels.
                for (int i = 0; i < mask.Length; i++) mask[i] = 0xFF;
                w.Write(mask);
                // Pushes everything the writer has buffered into the stream before it is rewound,
                // so the Icon reads the complete image.
                w.Flush();
                // Rewinds to the ICONDIR, because the Icon constructor reads from the current
                // position, which is otherwise the end of the stream.
                ms.Position = 0;
                return new Icon(ms);
            }
        }

        /// <summary>
        /// Each text property from here to TaskTypeStatic looks up the resource key equal to its
        /// own name. A property and its .resx entry must therefore be renamed together; a mismatch
        /// shows the key text instead of throwing.
        /// </summary>
        public static string ButtonAdd
        {
            get { return GetString("ButtonAdd"); }
        }

        public static string ButtonAddSkill
        {
            get { return GetString("ButtonAddSkill"); }
        }

        public static string ButtonApply
        {
            get { return GetString("ButtonApply"); }
        }

        public static string ButtonCancel
        {
            get { return GetString("ButtonCancel"); }
        }

        public static string ButtonClose
        {
            get { return GetString("ButtonClose"); }
        }

        public static string ButtonEdit
        {
            get { return GetString("ButtonEdit"); }
        }

        public static string ButtonNew
        {
            get { return GetString("ButtonNew"); }
        }

        public static string ButtonOK
        {
            get { return GetString("ButtonOK"); }
        }

        public static string ButtonRemove
        {
            get { return GetString("ButtonRemove"); }
        }

        public static string CalendarEditDialogTitle
        {
            get { return GetString("CalendarEditDialogTitle"); }
        }

        public static string ColumnDelay
        {
            get { return GetString("ColumnDelay"); }
        }

        public static string ColumnEndTime
        {
            get { return GetString("ColumnEndTime"); }
        }

        public static string ColumnFrom
        {
            get { return GetString("ColumnFrom"); }
        }

        public static string ColumnHours
        {
            get { return GetString("ColumnHours"); }
        }

        public static string ColumnKey
        {
            get { return GetString("ColumnKey"); }
        }

        public static string ColumnPropertyName
        {
            get { return GetString("ColumnPropertyName"); }
        }

        public static string ColumnPropertyValue
        {
            get { return GetString("ColumnPropertyValue"); }
        }

        public static string ColumnRelationMode
        {
            get { return GetString("ColumnRelationMode"); }
        }

        public static string ColumnRelationType
        {
            get { return GetString("ColumnRelationType"); }
        }

        public static string ColumnResource
        {
            get { return GetString("ColumnResource"); }
        }

        public static string ColumnStartTime
        {
            get { return GetString("ColumnStartTime"); }
        }

        public static string ColumnTask
        {
            get { return GetString("ColumnTask"); }
        }

        public static string ColumnTo
        {
            get { return GetString("ColumnTo"); }
        }

        public static string ColumnUnits
        {
            get { return GetString("ColumnUnits"); }
        }

        public static string ColumnWorking
        {
            get { return GetString("ColumnWorking"); }
        }

        public static string CombinationBoth
        {
            get { return GetString("CombinationBoth"); }
        }

        public static string CombinationEither
        {
            get { return GetString("CombinationEither"); }
        }

        public static string CombinationProjectCalendar
        {
            get { return GetString("CombinationProjectCalendar"); }
        }

        public static string CombinationTaskCalendar
        {
            get { return GetString("CombinationTaskCalendar"); }
        }

        /// <summary>
        /// Like every text here, it is returned exactly as stored; any joining with other text is
        /// left to the caller.
        /// </summary>
        public static string CopyOfPrefixString
        {
            get { return GetString("CopyOfPrefixString"); }
        }

        public static string DefaultCalendarEntry
        {
            get { return GetString("DefaultCalendarEntry"); }
        }

        public static string DefaultCalendarName
        {
            get { return GetString("DefaultCalendarName"); }
        }

        public static string DurationDayHourMinuteCharacterArray
        {
            get { return GetString("DurationDayHourMinuteCharacterArray"); }
        }

        public static string DurationTypeElapsed
        {
            get { return GetString("DurationTypeElapsed"); }
        }

        public static string DurationTypeWorkingDays
        {
            get { return GetString("DurationTypeWorkingDays"); }
        }

        public static string DurationTypeWorkingHours
        {
            get { return GetString("DurationTypeWorkingHours"); }
        }

        public static string GroupEditDialogTitle
        {
            get { return GetString("GroupEditDialogTitle"); }
        }

        public static string LabelASAP
        {
            get { return GetString("LabelASAP"); }
        }

        public static string LabelBarColor
        {
            get { return GetString("LabelBarColor"); }
        }

        public static string LabelBorderColor
        {
            get { return GetString("LabelBorderColor"); }
        }

        public static string LabelCalendar
        {
            get { return GetString("LabelCalendar"); }
        }

        public static string LabelCalendarCombination
        {
            get { return GetString("LabelCalendarCombination"); }
        }

        public static string LabelChildren
        {
            get { return GetString("LabelChildren"); }
        }

        public static string LabelCompany
        {
            get { return GetString("LabelCompany"); }
        }

        public static string LabelCostPerHour
        {
            get { return GetString("LabelCostPerHour"); }
        }

        public static string LabelDates
        {
            get { return GetString("LabelDates"); }
        }

        public static string LabelDescription
        {
            get { return GetString("LabelDescription"); }
        }

        public static string LabelDuration
        {
            get { return GetString("LabelDuration"); }
        }

        public static string LabelDurationType
        {
            get { return GetString("LabelDurationType"); }
        }

        public static string LabelEndDate
        {
            get { return GetString("LabelEndDate"); }
        }

        public static string LabelEndDateRule
        {
            get { return GetString("LabelEndDateRule"); }
        }

        public static string LabelEstimated
        {
            get { return GetString("LabelEstimated"); }
        }

        public static string LabelExceptions
        {
            get { return GetString("LabelExceptions"); }
        }

        public static string LabelInheritedCalendar
        {
            get { return GetString("LabelInheritedCalendar"); }
        }

        public static string LabelManager
        {
            get { return GetString("LabelManager"); }
        }

        public static string LabelMaxUnits
        {
            get { return GetString("LabelMaxUnits"); }
        }

        public static string LabelMilestone
        {
            get { return GetString("LabelMilestone"); }
        }

        public static string LabelName
        {
            get { return GetString("LabelName"); }
        }

        public static string LabelPercentDone
        {
            get { return GetString("LabelPercentDone"); }
        }

        public static string LabelPriority
        {
            get { return GetString("LabelPriority"); }
        }

        public static string LabelProgressColor
        {
            get { return GetString("LabelProgressColor"); }
        }

        public static string LabelProjectCalendarCombination
        {
            get { return GetString("LabelProjectCalendarCombination"); }
        }

        public static string LabelResourceCalendar
        {
            get { return GetString("LabelResourceCalendar"); }
        }

        public static string LabelRole
        {
            get { return GetString("LabelRole"); }
        }

        public static string LabelStartDate
        {
            get { return GetString("LabelStartDate"); }
        }

        public static string LabelStartDateRule
        {
            get { return GetString("LabelStartDateRule"); }
        }

        public static string LabelStatus
        {
            get { return GetString("LabelStatus"); }
        }

        public static string LabelTaskType
        {
            get { return GetString("LabelTaskType"); }
        }

        public static string LabelTextColor
        {
            get { return GetString("LabelTextColor"); }
        }

        public static string LabelUnitsAssigned
        {
            get { return GetString("LabelUnitsAssigned"); }
        }

        public static string LabelWork
        {
            get { return GetString("LabelWork"); }
        }

        public static string LabelWorkingWeek
        {
            get { return GetString("LabelWorkingWeek"); }
        }

        /// <summary>
        /// The Message_ texts are returned as stored, and nothing here fills in or formats any part
        /// of them.
        /// </summary>
        public static string Message_AlignProjectTaskCount
        {
            get { return GetString("Message_AlignProjectTaskCount"); }
        }

        public static string Message_EndBeforeStart
        {
            get { return GetString("Message_EndBeforeStart"); }
        }

        public static string Message_InvalidDuration
        {
            get { return GetString("Message_InvalidDuration"); }
        }

        public static string Message_InvalidNumber
        {
            get { return GetString("Message_InvalidNumber"); }
        }

        public static string Message_InvalidValue
        {
            get { return GetString("Message_InvalidValue"); }
        }

        public static string Message_InvalidWorkingHours
        {
            get { return GetString("Message_InvalidWorkingHours"); }
        }

        public static string Message_NotAGanttFile
        {
            get { return GetString("Message_NotAGanttFile"); }
        }

        public static string Message_NotGanttClipboardData
        {
            get { return GetString("Message_NotGanttClipboardData"); }
        }

        public static string Message_PleaseEnterName
        {
            get { return GetString("Message_PleaseEnterName"); }
        }

        public static string Message_PleaseEnterNewSkillName
        {
            get { return GetString("Message_PleaseEnterNewSkillName"); }
        }

        public static string Message_SkillAlreadyExists
        {
            get { return GetString("Message_SkillAlreadyExists"); }
        }

        public static string NewCalendarName
        {
            get { return GetString("NewCalendarName"); }
        }

        public static string NoInheritance
        {
            get { return GetString("NoInheritance"); }
        }

        public static string PrintIncludeGrid
        {
            get { return GetString("PrintIncludeGrid"); }
        }

        public static string PrintMultiPage
        {
            get { return GetString("PrintMultiPage"); }
        }

        public static string PrintOptionsTitle
        {
            get { return GetString("PrintOptionsTitle"); }
        }

        public static string PrintOverlappingPixels
        {
            get { return GetString("PrintOverlappingPixels"); }
        }

        public static string ProjectSettingsDialogTitle
        {
            get { return GetString("ProjectSettingsDialogTitle"); }
        }

        /// <summary>
        /// The Relation, RuleX, Search, Solver, Tab and TaskType texts below follow the same
        /// key-equals-name lookup, so a missing entry shows its key.
        /// </summary>
        public static string RelationEndEnd
        {
            get { return GetString("RelationEndEnd"); }
        }

        public static string RelationEndStart
        {
            get { return GetString("RelationEndStart"); }
        }

        public static string RelationModeHard
        {
            get { return GetString("RelationModeHard"); }
        }

        public static string RelationModeSoft
        {
            get { return GetString("RelationModeSoft"); }
        }

        public static string RelationStartEnd
        {
            get { return GetString("RelationStartEnd"); }
        }

        public static string RelationStartStart
        {
            get { return GetString("RelationStartStart"); }
        }

        public static string ResourceEditDialogTitle
        {
            get { return GetString("ResourceEditDialogTitle"); }
        }

        public static string RuleMustBeOn
        {
            get { return GetString("RuleMustBeOn"); }
        }

        public static string RuleNone
        {
            get { return GetString("RuleNone"); }
        }

        public static string RuleNotEarlierThan
        {
            get { return GetString("RuleNotEarlierThan"); }
        }

        public static string RuleNotLaterThan
        {
            get { return GetString("RuleNotLaterThan"); }
        }

        public static string SearchDialogFindWhat
        {
            get { return GetString("SearchDialogFindWhat"); }
        }

        public static string SearchDialogTitle
        {
            get { return GetString("SearchDialogTitle"); }
        }

        public static string SearchInDescription
        {
            get { return GetString("SearchInDescription"); }
        }

        public static string SearchInName
        {
            get { return GetString("SearchInName"); }
        }

        public static string SearchInProperties
        {
            get { return GetString("SearchInProperties"); }
        }

        public static string SearchMatchCase
        {
            get { return GetString("SearchMatchCase"); }
        }

        public static string SearchNoFieldSelected
        {
            get { return GetString("SearchNoFieldSelected"); }
        }

        public static string SearchNotFound
        {
            get { return GetString("SearchNotFound"); }
        }

        public static string SearchPassedEnd
        {
            get { return GetString("SearchPassedEnd"); }
        }

        public static string SearchStatusText
        {
            get { return GetString("SearchStatusText"); }
        }

        public static string SearchWholeWord
        {
            get { return GetString("SearchWholeWord"); }
        }

        public static string SolverDialogTitle
        {
            get { return GetString("SolverDialogTitle"); }
        }

        public static string SolverKeepStartedTasks
        {
            get { return GetString("SolverKeepStartedTasks"); }
        }

        public static string SolverLevelResources
        {
            get { return GetString("SolverLevelResources"); }
        }

        public static string SolverOnlySelectedTasks
        {
            get { return GetString("SolverOnlySelectedTasks"); }
        }

        public static string SolverResult
        {
            get { return GetString("SolverResult"); }
        }

        public static string SolverSolve
        {
            get { return GetString("SolverSolve"); }
        }

        public static string SolverUsePriorities
        {
            get { return GetString("SolverUsePriorities"); }
        }

        public static string TabBar
        {
            get { return GetString("TabBar"); }
        }

        public static string TabChildItems
        {
            get { return GetString("TabChildItems"); }
        }

        public static string TabGeneral
        {
            get { return GetString("TabGeneral"); }
        }

        public static string TabProgressBar
        {
            get { return GetString("TabProgressBar"); }
        }

        public static string TabProperties
        {
            get { return GetString("TabProperties"); }
        }

        public static string TabSkills
        {
            get { return GetString("TabSkills"); }
        }

        public static string TabText
        {
            get { return GetString("TabText"); }
        }

        public static string TaskTypeFixedDuration
        {
            get { return GetString("TaskTypeFixedDuration"); }
        }

        public static string TaskTypeFixedUnits
        {
            get { return GetString("TaskTypeFixedUnits"); }
        }

        public static string TaskTypeFixedWork
        {
            get { return GetString("TaskTypeFixedWork"); }
        }

        public static string TaskTypeStatic
        {
            get { return GetString("TaskTypeStatic"); }
        }

        /// <summary>
        /// Each icon property from here to the end returns the cached blank icon for its name. All
        /// have identical content, but there is one separate instance per name, and the same
        /// instance on every read.
        /// </summary>
        public static Icon ASAP
        {
            get { return GetIcon("ASAP"); }
        }

        public static Icon Estimated
        {
            get { return GetIcon("Estimated"); }
        }

        public static Icon OverDue
        {
            get { return GetIcon("OverDue"); }
        }

        public static Icon Priority_High
        {
            get { return GetIcon("Priority_High"); }
        }

        public static Icon Priority_Higher
        {
            get { return GetIcon("Priority_Higher"); }
        }

        public static Icon Priority_Low
        {
            get { return GetIcon("Priority_Low"); }
        }

        public static Icon Priority_Lower
        {
            get { return GetIcon("Priority_Lower"); }
        }

        public static Icon Status_Done
        {
            get { return GetIcon("Status_Done"); }
        }

        public static Icon Status_Paused
        {
            get { return GetIcon("Status_Paused"); }
        }

        public static Icon Status_Running
        {
            get { return GetIcon("Status_Running"); }
        }

        public static Icon Status_Waiting
        {
            get { return GetIcon("Status_Waiting"); }
        }

        /// <summary>
        /// Lower-case names are used as cache keys exactly as written. The dictionary compares
        /// case-sensitively, so "Happy" would become a separate entry.
        /// </summary>
        public static Icon happy
        {
            get { return GetIcon("happy"); }
        }

        public static Icon unhappy
        {
            get { return GetIcon("unhappy"); }
        }

        public static Icon pinned
        {
            get { return GetIcon("pinned"); }
        }

        public static Icon pinned_left
        {
            get { return GetIcon("pinned_left"); }
        }

        public static Icon pinned_right
        {
            get { return GetIcon("pinned_right"); }
        }

        /// <summary>
        /// Like the other icons, it is built on first read and cached, so it costs nothing on later
        /// reads.
        /// </summary>
        public static Icon warning
        {
            get { return GetIcon("warning"); }
        }
    }
}
