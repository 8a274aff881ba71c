// Stand-in for Microsoft.Office.Interop.MSProject (the MS Project host program, which is not
// here): the application object only, found by its ProgId; it keeps its window settings.
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.MSProject
{
    /// <summary>The MS Project application.</summary>
    [ProgId("MSProject.Application")]
    public class Application
    {
        public string Caption { get; set; } = "Microsoft Project";
        public string Version => "16.0";
        public bool Visible { get; set; }
        public void Quit(object SaveChanges = null) { }
    }

    /// <summary>The MS Project application class as created with New.</summary>
    [ProgId("MSProject.Application")]
    public class ApplicationClass : Application { }
}
