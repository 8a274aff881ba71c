using System.Reflection;

namespace System.Runtime.InteropServices
{
    /// <summary>
    /// The add-in releases the Excel objects it holds with Marshal.FinalReleaseComObject, as Excel's objects are COM
    /// objects. Those of the Excel stand-in (stubs/Office) are plain objects, which the framework's Marshal refuses
    /// ("Value must be a Com object"): the add-in's calls reach this Marshal, which hands COM objects to the framework's
    /// and leaves the others to the garbage collector.
    /// </summary>
    internal static class Marshal
    {
        private static readonly Type Framework = typeof(GCHandle).Assembly.GetType("System.Runtime.InteropServices.Marshal");

        public static int FinalReleaseComObject(object o)
        {
            if (!(bool)Framework.GetMethod("IsComObject").Invoke(null, new[] { o })) return 0;
            return (int)Framework.GetMethod("FinalReleaseComObject").Invoke(null, new[] { o });
        }
    }
}
