using Microsoft.Office.Tools.Ribbon;

namespace ZenreNex
{
    public partial class ZenreNexRibbon
    {
        /// <summary>
        /// The ribbon of the add-in, set when the host loads it; the add-in's other classes reach its
        /// buttons through it.
        /// </summary>
        internal static ZenreNexRibbon ribbon;

        /// <summary>
        /// The items of the dynamic menu mnuTARGETDEFINE, created the first time the menu opens.
        /// </summary>
        internal RibbonButton btnDefineTargetArea;
        internal RibbonButton btnDefineTargetOrigins;
        internal RibbonButton btnDefineTargetManual;

        private bool menuTargetDefineHasBeenDefined = false;
    }
}
