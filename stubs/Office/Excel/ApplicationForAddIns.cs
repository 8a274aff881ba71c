// Stand-in for Microsoft.Office.Interop.Excel (the Excel host program, which is not here): what an
// add-in reads of the application - its events, raised as Excel raises them, its folders and the
// links setting.
using System;
using System.IO;

namespace Microsoft.Office.Interop.Excel
{
    public delegate void AppEvents_WorkbookActivateEventHandler(Workbook Wb);
    public delegate void AppEvents_SheetBeforeRightClickEventHandler(object Sh, Range Target, ref bool Cancel);

    /// <summary>What the application shares with its other objects: the application they belong to.</summary>
    public abstract class _Application
    {
        /// <summary>The application itself.</summary>
        public Application Application => (Application)this;
    }

    public partial class Application : _Application
    {
        /// <summary>Raised when a workbook becomes the active one (opened, added or activated).</summary>
        public event AppEvents_WorkbookActivateEventHandler WorkbookActivate;
        /// <summary>Raised before Excel shows the context menu of the cells right-clicked.</summary>
        public event AppEvents_SheetBeforeRightClickEventHandler SheetBeforeRightClick;

        internal void OnWorkbookActivate(Workbook wb)
        {
            if (EnableEvents) WorkbookActivate?.Invoke(wb);
        }

        /// <summary>
        /// The user right-clicks the cells: raises SheetBeforeRightClick as Excel does; True when a handler
        /// cancelled Excel's own context menu.
        /// </summary>
        public bool RightClick(Range target)
        {
            bool cancel = false;
            if (EnableEvents) SheetBeforeRightClick?.Invoke(target.Worksheet, target, ref cancel);
            return cancel;
        }

        /// <summary>Whether Excel asks before updating the links of a workbook it opens.</summary>
        public bool AskToUpdateLinks { get; set; } = true;

        /// <summary>The Library folder of the application (beside the stand-in).</summary>
        public string LibraryPath => Path.Combine(Path.GetDirectoryName(typeof(Application).Assembly.Location), "Library");

        /// <summary>The folder of the user's templates, ending with a separator.</summary>
        public string TemplatesPath =>
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates") + Path.DirectorySeparatorChar;
    }
}
