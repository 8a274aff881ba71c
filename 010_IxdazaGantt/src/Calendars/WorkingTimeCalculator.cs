using System;
using System.Collections.Generic;

namespace Ixdaza.Gantt.Calendars
{
    /// <summary>
    /// Something that knows the working spans of any day (a calendar, or two calendars
    /// combined).
    /// </summary>
    public interface IWorkingTimeSource
    {
        /// <summary>
        /// Working spans of the day as sorted, non-overlapping pairs of hours (start, end)
        /// within 0..24; empty for a day off.
        /// </summary>
        double[] GetWorkingIntervals(DateTime day);
    }

    /// <summary>
    /// Date arithmetic in working time: counting working hours or working days between dates
    /// and adding working time to a date, forward or backward.
    /// </summary>
    public static class WorkingTimeCalculator
    {
        /// <summary>
        /// Longest run of days without working time that is searched through before a
        /// calculation gives up and counts elapsed time instead.
        /// </summary>
        public const int MaxDaysWithoutWorkingTime = 3660;

        private static readonly double[] Empty = new double[0];

        /// <summary>
        /// Sorts, clamps to 0..24 and merges spans into pairs of hours.
        /// </summary>
        public static double[] Merge(IEnumerable<WorkingHour> hours)
        {
            if (hours == null) return Empty;
            List<KeyValuePair<double, double>> spans = new List<KeyValuePair<double, double>>();
            foreach (WorkingHour h in hours)
            {
                if (h == null) continue;
                double s = Math.Max(0, Math.Min(24, h.StartHour));
                double e = Math.Max(0, Math.Min(24, h.EndHour));
                if (e > s) spans.Add(new KeyValuePair<double, double>(s, e));
            }
            return MergeSpans(spans);
        }

        internal static double[] MergeSpans(List<KeyValuePair<double, double>> spans)
        {
            if (spans.Count == 0) return Empty;
            spans.Sort((a, b) => a.Key.CompareTo(b.Key));
            List<double> result = new List<double>();
            double cs = spans[0].Key, ce = spans[0].Value;
            for (int i = 1; i < spans.Count; i++)
            {
                if (spans[i].Key <= ce)
                {
                    if (spans[i].Value > ce) ce = spans[i].Value;
                }
                else
                {
                    result.Add(cs);
                    result.Add(ce);
                    cs = spans[i].Key;
                    ce = spans[i].Value;
                }
            }
            result.Add(cs);
            result.Add(ce);
            return result.ToArray();
        }

        /// <summary>
        /// Spans worked in both lists.
        /// </summary>
        public static double[] Intersect(double[] a, double[] b)
        {
            List<KeyValuePair<double, double>> spans = new List<KeyValuePair<double, double>>();
            for (int i = 0; i < a.Length; i += 2)
            {
                for (int j = 0; j < b.Length; j += 2)
                {
                    double s = Math.Max(a[i], b[j]);
                    double e = Math.Min(a[i + 1], b[j + 1]);
                    if (e > s) spans.Add(new KeyValuePair<double, double>(s, e));
                }
            }
            return MergeSpans(spans);
        }

        /// <summary>
        /// Spans worked in either list.
        /// </summary>
        public static double[] Union(double[] a, double[] b)
        {
            List<KeyValuePair<double, double>> spans = new List<KeyValuePair<double, double>>();
            for (int i = 0; i < a.Length; i += 2) spans.Add(new KeyValuePair<double, double>(a[i], a[i + 1]));
            for (int j = 0; j < b.Length; j += 2) spans.Add(new KeyValuePair<double, double>(b[j], b[j + 1]));
            return MergeSpans(spans);
        }

        private static bool IsOpen(DateTime d)
        {
            return d == DateTime.MinValue || d == DateTime.MaxValue;
        }

        private static DateTime At(DateTime day, double hour)
        {
            return day.AddTicks((long)Math.Round(hour * TimeSpan.TicksPerHour));
        }

        public static bool IsWorkingDay(IWorkingTimeSource source, DateTime day)
        {
            return source.GetWorkingIntervals(day.Date).Length > 0;
        }

        /// <summary>
        /// Working time between two dates.
        /// </summary>
        public static TimeSpan WorkingHoursInRange(IWorkingTimeSource source, DateTime start, DateTime end)
        {
            if (end <= start || IsOpen(start) || IsOpen(end)) return TimeSpan.Zero;
            long ticks = 0;
            for (DateTime day = start.Date; day < end; day = day.AddDays(1))
            {
                double[] iv = source.GetWorkingIntervals(day);
                for (int i = 0; i < iv.Length; i += 2)
                {
                    DateTime s = At(day, iv[i]);
                    DateTime e = At(day, iv[i + 1]);
                    if (s < start) s = start;
                    if (e > end) e = end;
                    if (e > s) ticks += (e - s).Ticks;
                }
            }
            return TimeSpan.FromTicks(ticks);
        }

        /// <summary>
        /// Number of working days between two dates; a part of a working day counts as the part
        /// of the day covered.
        /// </summary>
        public static double WorkingDaysInRange(IWorkingTimeSource source, DateTime start, DateTime end)
        {
            if (end <= start || IsOpen(start) || IsOpen(end)) return 0;
            long ticks = 0;
            for (DateTime day = start.Date; day < end; day = day.AddDays(1))
            {
                if (!IsWorkingDay(source, day)) continue;
                DateTime s = day < start ? start : day;
                DateTime e = day.AddDays(1) > end ? end : day.AddDays(1);
                if (e > s) ticks += (e - s).Ticks;
            }
            return (double)ticks / TimeSpan.TicksPerDay;
        }

        /// <summary>
        /// Date reached by working the given time from start (backward for a negative time).
        /// </summary>
        public static DateTime AddWorkingTime(IWorkingTimeSource source, DateTime start, TimeSpan time)
        {
            if (IsOpen(start) || time == TimeSpan.Zero) return start;
            if (time > TimeSpan.Zero) return AddWorkingTimeForward(source, start, time.Ticks);
            return AddWorkingTimeBackward(source, start, -time.Ticks);
        }

        private static DateTime AddWorkingTimeForward(IWorkingTimeSource source, DateTime start, long remaining)
        {
            DateTime cur = start;
            DateTime day = start.Date;
            int idle = 0;
            while (true)
            {
                double[] iv = source.GetWorkingIntervals(day);
                bool worked = false;
                for (int i = 0; i < iv.Length; i += 2)
                {
                    DateTime s = At(day, iv[i]);
                    DateTime e = At(day, iv[i + 1]);
                    if (cur >= e) continue;
                    DateTime from = cur > s ? cur : s;
                    long avail = (e - from).Ticks;
                    if (remaining <= avail) return from.AddTicks(remaining);
                    remaining -= avail;
                    cur = e;
                    worked = true;
                }
                idle = worked ? 0 : idle + 1;
                if (idle > MaxDaysWithoutWorkingTime || day >= DateTime.MaxValue.Date.AddDays(-2)) return SafeAddTicks(cur, remaining);
                day = day.AddDays(1);
                if (cur < day) cur = day;
            }
        }

        private static DateTime AddWorkingTimeBackward(IWorkingTimeSource source, DateTime end, long remaining)
        {
            DateTime cur = end;
            DateTime day = end.TimeOfDay == TimeSpan.Zero ? end.Date.AddDays(-1) : end.Date;
            int idle = 0;
            while (true)
            {
                double[] iv = source.GetWorkingIntervals(day);
                bool worked = false;
                for (int i = iv.Length - 2; i >= 0; i -= 2)
                {
                    DateTime s = At(day, iv[i]);
                    DateTime e = At(day, iv[i + 1]);
                    if (cur <= s) continue;
                    DateTime to = cur < e ? cur : e;
                    long avail = (to - s).Ticks;
                    if (remaining <= avail) return to.AddTicks(-remaining);
                    remaining -= avail;
                    cur = s;
                    worked = true;
                }
                idle = worked ? 0 : idle + 1;
                if (idle > MaxDaysWithoutWorkingTime || day <= DateTime.MinValue.Date.AddDays(2)) return SafeAddTicks(cur, -remaining);
                if (cur > day) cur = day;
                day = day.AddDays(-1);
            }
        }

        /// <summary>
        /// Date reached by working the given number of working days from start (backward for a
        /// negative number). Days off are skipped; fractions are parts of a day.
        /// </summary>
        public static DateTime AddWorkingDays(IWorkingTimeSource source, DateTime start, double days)
        {
            if (IsOpen(start) || days == 0 || double.IsNaN(days)) return start;
            long remaining = (long)Math.Round(Math.Abs(days) * TimeSpan.TicksPerDay);
            int idle = 0;
            if (days > 0)
            {
                DateTime cur = start;
                while (true)
                {
                    DateTime day = cur.Date;
                    DateTime next = day.AddDays(1);
                    if (IsWorkingDay(source, day))
                    {
                        long avail = (next - cur).Ticks;
                        if (remaining <= avail) return cur.AddTicks(remaining);
                        remaining -= avail;
                        idle = 0;
                    }
                    else if (++idle > MaxDaysWithoutWorkingTime)
                    {
                        return SafeAddTicks(cur, remaining);
                    }
                    if (next >= DateTime.MaxValue.Date) return SafeAddTicks(cur, remaining);
                    cur = next;
                }
            }
            else
            {
                DateTime cur = start;
                while (true)
                {
                    DateTime day = cur.TimeOfDay == TimeSpan.Zero ? cur.Date.AddDays(-1) : cur.Date;
                    if (IsWorkingDay(source, day))
                    {
                        long avail = (cur - day).Ticks;
                        if (remaining <= avail) return cur.AddTicks(-remaining);
                        remaining -= avail;
                        idle = 0;
                    }
                    else if (++idle > MaxDaysWithoutWorkingTime)
                    {
                        return SafeAddTicks(cur, -remaining);
                    }
                    if (day <= DateTime.MinValue.Date.AddDays(1)) return SafeAddTicks(cur, -remaining);
                    cur = day;
                }
            }
        }

        /// <summary>
        /// The date itself when it lies on a working day, else the start of the next working
        /// day.
        /// </summary>
        public static DateTime NextWorkingDayStart(IWorkingTimeSource source, DateTime date)
        {
            if (IsOpen(date)) return date;
            if (IsWorkingDay(source, date)) return date;
            DateTime day = date.Date;
            for (int i = 0; i < MaxDaysWithoutWorkingTime; i++)
            {
                day = day.AddDays(1);
                if (IsWorkingDay(source, day)) return day;
            }
            return date;
        }

        /// <summary>
        /// The date itself when the time just before it lies on a working day, else the end
        /// (midnight) of the previous working day.
        /// </summary>
        public static DateTime PreviousWorkingDayEnd(IWorkingTimeSource source, DateTime date)
        {
            if (IsOpen(date)) return date;
            DateTime day = date.TimeOfDay == TimeSpan.Zero ? date.Date.AddDays(-1) : date.Date;
            if (IsWorkingDay(source, day)) return date;
            for (int i = 0; i < MaxDaysWithoutWorkingTime; i++)
            {
                day = day.AddDays(-1);
                if (IsWorkingDay(source, day)) return day.AddDays(1);
            }
            return date;
        }

        /// <summary>
        /// The date itself when it lies in working time, else the start of the next working
        /// span.
        /// </summary>
        public static DateTime NextWorkingTime(IWorkingTimeSource source, DateTime date)
        {
            if (IsOpen(date)) return date;
            DateTime day = date.Date;
            for (int n = 0; n < MaxDaysWithoutWorkingTime; n++)
            {
                double[] iv = source.GetWorkingIntervals(day);
                for (int i = 0; i < iv.Length; i += 2)
                {
                    DateTime s = At(day, iv[i]);
                    DateTime e = At(day, iv[i + 1]);
                    if (date < e) return date > s ? date : s;
                }
                day = day.AddDays(1);
            }
            return date;
        }

        /// <summary>
        /// The date itself when working time ends at or runs through it, else the end of the
        /// previous working span.
        /// </summary>
        public static DateTime PreviousWorkingTime(IWorkingTimeSource source, DateTime date)
        {
            if (IsOpen(date)) return date;
            DateTime day = date.TimeOfDay == TimeSpan.Zero ? date.Date.AddDays(-1) : date.Date;
            for (int n = 0; n < MaxDaysWithoutWorkingTime; n++)
            {
                double[] iv = source.GetWorkingIntervals(day);
                for (int i = iv.Length - 2; i >= 0; i -= 2)
                {
                    DateTime s = At(day, iv[i]);
                    DateTime e = At(day, iv[i + 1]);
                    if (date > s) return date < e ? date : e;
                }
                day = day.AddDays(-1);
            }
            return date;
        }

        /// <summary>
        /// True when the instant lies inside a working span.
        /// </summary>
        public static bool IsWorkingTime(IWorkingTimeSource source, DateTime date)
        {
            if (IsOpen(date)) return false;
            double[] iv = source.GetWorkingIntervals(date.Date);
            double h = date.TimeOfDay.TotalHours;
            for (int i = 0; i < iv.Length; i += 2)
            {
                if (h >= iv[i] && h < iv[i + 1]) return true;
            }
            return false;
        }

        private static DateTime SafeAddTicks(DateTime d, long ticks)
        {
            try
            {
                return d.AddTicks(ticks);
            }
            catch (ArgumentOutOfRangeException)
            {
                return ticks > 0 ? DateTime.MaxValue : DateTime.MinValue;
            }
        }
    }
}
