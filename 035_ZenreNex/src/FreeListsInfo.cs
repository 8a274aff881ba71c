/*
 * Holds free-list names mapped to their encoded column entries.
 */
using System.Collections.Generic;

namespace ZenreNex
{
    public class FreeListsInfo
    {
        public Dictionary<string, List<string>> sheetNamesAndColumns;
    }
}
