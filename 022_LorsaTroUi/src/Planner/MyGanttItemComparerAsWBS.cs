using System.Collections.Generic;
using Ixdaza.Gantt;

namespace LorsaTro.Ui.Planner
{ 
    public class MyGanttItemComparerAsWBS : IComparer<GanttItem>
    {
        ConversionFunctions Conversion = new();

        public int Compare(GanttItem item1, GanttItem item2)
        {
            bool Treated = false;

            // The non-short-circuit & evaluates both null checks; either item being null falls
            // through to -1.
            if ((item1 != null) & (item2 != null))
            {
                Treated = true;
            }

            if (Treated)
            {

                // A missing PositionOnScreen leaves the page at -1, which fails the positive check
                // below.
                string Position1 = (string?)item1.GetProperty("PositionOnScreen");
                double Page1 = -1;
                if (Position1 != null)
                {
                    Page1 = Conversion.USStringToDouble(Position1);
                }

                string Position2 = (string?)item2.GetProperty("PositionOnScreen");
                double Page2 = -1;
                if (Position2 != null)
                {
                    Page2 = Conversion.USStringToDouble(Position2);
                }

                // Only when both positions are positive is a real order returned; every other case
                // returns -1, even with the arguments swapped.
                if ((Page1 > 0) & (Page2 > 0))
                {

                    if (item1 == item2)
                    {
                        return 0;
                    }

                    // Equal positions on different items also return -1.
                    if (Page1 > Page2)
                    {
                        return 1;
                    }
                    else return -1;

                }
            }
            return -1;
        }
    }
}
