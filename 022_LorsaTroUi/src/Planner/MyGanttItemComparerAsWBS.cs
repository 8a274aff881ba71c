/*
 * Sorts Gantt items by the number in their PositionOnScreen property, which is read as a string
 * and parsed by ConversionFunctions, so a dot or a comma both work as decimal separator.
 */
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

            // If either item is null, Treated stays false and -1 is returned whichever argument
            // was null.
            if ((item1 != null) & (item2 != null))
            {
                Treated = true;
            }

            if (Treated)
            {

                string Position1 = (string?)item1.GetProperty("PositionOnScreen");
                // -1 marks a missing property, so it counts as unpositioned like any parsed value
                // of zero or less.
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

                // When both positions are positive they decide the order; otherwise items with a
                // positive position come first and the rest compare as equal.
                if ((Page1 > 0) & (Page2 > 0))
                {

                    if (item1 == item2)
                    {
                        return 0;
                    }

                    // Equal positions on different items compare as equal.
                    if (Page1 > Page2)
                    {
                        return 1;
                    }
                    else return (Page1 < Page2) ? -1 : 0;

                }
                // Example: Page1 = 3 and Page2 = -1 give false.CompareTo(true) = -1, so item1
                // sorts first.
                return (Page2 > 0).CompareTo(Page1 > 0);
            }
            return -1;
        }
    }
}
