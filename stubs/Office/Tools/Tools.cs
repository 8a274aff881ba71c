// Stand-in for VSTO (Microsoft.Office.Tools and Microsoft.Office.Tools.Excel: the add-in
// runtime of the Office host programs, which are not here): the add-in base class and the
// factory that gives the ribbon factory.
using System;
using System.ComponentModel;

namespace Microsoft.Office.Tools
{
    /// <summary>Base of an Office add-in: Startup and Shutdown events, raised by the host.</summary>
    public class AddInBase : Component
    {
        public event EventHandler Startup;
        public event EventHandler Shutdown;
        /// <summary>Raises Startup, as the host does when it loads the add-in.</summary>
        public void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);
        /// <summary>Raises Shutdown, as the host does when it unloads the add-in.</summary>
        public void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);

        private Microsoft.Office.Tools.Ribbon.RibbonBase[] _ribbons;
        /// <summary>The add-in's ribbons (none unless the add-in gives some).</summary>
        protected virtual Microsoft.Office.Tools.Ribbon.RibbonBase[] CreateRibbonObjects() => new Microsoft.Office.Tools.Ribbon.RibbonBase[0];
        /// <summary>Asks the add-in for its ribbons, as the host does once after loading it; the host then raises each one's Load (RibbonBase.OnLoad) when it shows it.</summary>
        public Microsoft.Office.Tools.Ribbon.RibbonBase[] GetRibbons() => _ribbons ?? (_ribbons = CreateRibbonObjects());
    }
}

namespace Microsoft.Office.Tools.Excel
{
    /// <summary>The factory of an Excel add-in's objects.</summary>
    public class ApplicationFactory
    {
        private readonly Microsoft.Office.Tools.Ribbon.RibbonFactory _ribbonFactory = new Microsoft.Office.Tools.Ribbon.RibbonFactory();
        public Microsoft.Office.Tools.Ribbon.RibbonFactory GetRibbonFactory() => _ribbonFactory;
        public Microsoft.Office.Tools.CustomTaskPaneCollection CreateCustomTaskPaneCollection() => new Microsoft.Office.Tools.CustomTaskPaneCollection();
    }
}
