namespace ZenreNex
{
    /// <summary>
    /// The part of the add-in that Office's add-in tools generate: the host's application, the task pane
    /// collection, the ribbons the host asks for, and the Globals that the add-in's classes reach them by.
    /// </summary>
    public sealed partial class ThisAddIn : Microsoft.Office.Tools.AddInBase
    {
        internal Microsoft.Office.Interop.Excel.Application Application;

        internal Microsoft.Office.Tools.CustomTaskPaneCollection CustomTaskPanes;

        /// <summary>
        /// Created by the host (Excel) when it loads the add-in, with its application; the host then raises
        /// Startup, asks for the ribbons and raises Shutdown when the add-in is unloaded.
        /// </summary>
        public ThisAddIn(Microsoft.Office.Interop.Excel.Application application)
        {
            Globals.Factory = new Microsoft.Office.Tools.Excel.ApplicationFactory();
            Globals.ThisAddIn = this;
            Application = application;
            CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection();
            InternalStartup();
        }

        /// <summary>
        /// The ribbons of the add-in, created when the host asks for them.
        /// </summary>
        protected override Microsoft.Office.Tools.Ribbon.RibbonBase[] CreateRibbonObjects()
        {
            return new Microsoft.Office.Tools.Ribbon.RibbonBase[] { new ZenreNexRibbon() };
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && CustomTaskPanes != null)
            {
                CustomTaskPanes.Dispose();
            }
            base.Dispose(disposing);
        }
    }

    internal sealed partial class Globals
    {
        private Globals()
        {
        }

        private static ThisAddIn _ThisAddIn;

        private static Microsoft.Office.Tools.Excel.ApplicationFactory _factory;

        internal static ThisAddIn ThisAddIn
        {
            get
            {
                return _ThisAddIn;
            }
            set
            {
                if (_ThisAddIn == null)
                {
                    _ThisAddIn = value;
                }
                else
                {
                    throw new System.NotSupportedException();
                }
            }
        }

        internal static Microsoft.Office.Tools.Excel.ApplicationFactory Factory
        {
            get
            {
                return _factory;
            }
            set
            {
                if (_factory == null)
                {
                    _factory = value;
                }
                else
                {
                    throw new System.NotSupportedException();
                }
            }
        }
    }
}
