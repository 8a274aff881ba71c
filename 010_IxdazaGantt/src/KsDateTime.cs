using System;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Date helpers of the control as extension methods: rounding a date or time span to a
    /// granularity step (GranularityHelpers) and a few comparisons used with chart dates.
    /// </summary>
    public static class KsDateTime
    {
        public static DateTime FloorDate(this DateTime dt, Granularities granularity)
        {
            return GranularityHelpers.FloorDate(dt, granularity);
        }

        public static DateTime CeilDate(this DateTime dt, Granularities granularity)
        {
            return GranularityHelpers.CeilDate(dt, granularity);
        }

        public static DateTime RoundDate(this DateTime dt, Granularities granularity)
        {
            return GranularityHelpers.RoundDate(dt, granularity);
        }

        public static TimeSpan FloorTimeSpan(this TimeSpan ts, Granularities granularity)
        {
            return GranularityHelpers.FloorTimeSpan(ts, granularity);
        }

        public static TimeSpan CeilTimeSpan(this TimeSpan ts, Granularities granularity)
        {
            return GranularityHelpers.CeilTimeSpan(ts, granularity);
        }

        /// <summary>
        /// True for the open-range markers DateTime.MinValue and DateTime.MaxValue.
        /// </summary>
        public static bool IsOpenDate(this DateTime dt)
        {
            return dt == DateTime.MinValue || dt == DateTime.MaxValue;
        }

        /// <summary>
        /// The earlier of two dates.
        /// </summary>
        public static DateTime Min(DateTime a, DateTime b)
        {
            return a < b ? a : b;
        }

        /// <summary>
        /// The later of two dates.
        /// </summary>
        public static DateTime Max(DateTime a, DateTime b)
        {
            return a > b ? a : b;
        }
    }
}
