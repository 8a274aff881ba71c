using System;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Dates of a task: end worked out from start and working duration through the task's
    /// calendar, constraints and the rules used by the layout logic.
    /// </summary>
    public partial class TaskItem
    {
        #region date setters

        /// <summary>
        /// Start of the task, rounded down to its granularity. Outside BeginEdit/EndEdit a static
        /// task keeps its end (the duration follows), the other types keep their duration (the
        /// end follows).
        /// </summary>
        public override DateTime StartDate
        {
            get { return m_StartDate; }
            set
            {
                value = GranularityHelpers.FloorDate(value, Granularity);
                if (IsEditing)
                {
                    m_StartDate = value;
                    return;
                }
                if (m_StartDate == value) return;
                BeginEdit();
                m_StartDate = value;
                bool keep = KeepsDurationOnMove || m_IsMilestone || value > m_EndDate;
                EndEdit(keep, TaskShiftModes.fromLeft, false);
            }
        }

        /// <summary>
        /// End of the task, rounded up to its granularity. Outside BeginEdit/EndEdit the start
        /// stays and the duration follows.
        /// </summary>
        public override DateTime EndDate
        {
            get { return m_EndDate; }
            set
            {
                value = GranularityHelpers.CeilDate(value, Granularity);
                if (IsEditing)
                {
                    m_EndDate = value;
                    return;
                }
                if (m_EndDate == value || m_IsMilestone) return;
                BeginEdit();
                m_EndDate = value;
                EndEdit(false, TaskShiftModes.fromRight, false);
            }
        }

        /// <summary>
        /// True for the task types that keep their duration when only the start is set.
        /// </summary>
        private bool KeepsDurationOnMove
        {
            get
            {
                return m_TaskType == TaskTypes.FixedDuration || m_TaskType == TaskTypes.FixedUnits || m_TaskType == TaskTypes.FixedWork;
            }
        }

        protected override void ApplyEdit(bool KeepDuration, TaskShiftModes ShiftMode)
        {
            if (m_IsMilestone)
            {
                if (ShiftMode == TaskShiftModes.fromRight) m_StartDate = m_EndDate;
                else m_EndDate = m_StartDate;
                OnChanged();
                return;
            }
            if (m_StartDate == DateTime.MaxValue || m_EndDate == DateTime.MinValue)
            {
                OnChanged();
                return;
            }
            if (KeepDuration)
            {
                if (ShiftMode == TaskShiftModes.fromLeft) m_EndDate = ComputeEnd(m_StartDate, m_Duration);
                else m_StartDate = ComputeStart(m_EndDate, m_Duration);
            }
            else
            {
                if (m_EndDate < m_StartDate)
                {
                    if (ShiftMode == TaskShiftModes.fromLeft) m_EndDate = m_StartDate;
                    else m_StartDate = m_EndDate;
                }
                m_Duration = ComputeDuration(m_StartDate, m_EndDate);
                if (m_TaskType == TaskTypes.FixedWork) m_Work = WorkFromDuration(m_Duration);
            }
            OnChanged();
        }

        /// <summary>
        /// Sets the start without any calculation (the end is only kept from lying before it).
        /// </summary>
        public void SetStartDateDirect(DateTime startDate)
        {
            m_StartDate = startDate;
            if (m_EndDate < m_StartDate) m_EndDate = m_StartDate;
        }

        /// <summary>
        /// Sets the end without any calculation (the start is only kept from lying after it).
        /// </summary>
        public void SetEndDateDirect(DateTime endDate)
        {
            m_EndDate = endDate;
            if (m_StartDate > m_EndDate) m_StartDate = m_EndDate;
        }

        /// <summary>
        /// Sets the working duration without moving a date (read from a file).
        /// </summary>
        internal void SetDurationDirect(TimeSpan duration)
        {
            m_Duration = duration < TimeSpan.Zero ? TimeSpan.Zero : duration;
        }

        /// <summary>
        /// Sets the fixed work without any calculation (read from a file).
        /// </summary>
        internal void SetWorkDirect(TimeSpan work)
        {
            m_Work = work;
        }

        /// <summary>
        /// Moves the task so it starts at startDate, keeping its working duration.
        /// </summary>
        public void SetStartDateKeepDuration(DateTime startDate)
        {
            if (m_StartDate == startDate) return;
            m_StartDate = startDate;
            m_EndDate = m_IsMilestone ? startDate : ComputeEnd(startDate, m_Duration);
            OnChanged();
        }

        /// <summary>
        /// Moves the task so it ends at endDate, keeping its working duration.
        /// </summary>
        public void SetEndDateKeepDuration(DateTime endDate)
        {
            if (m_EndDate == endDate) return;
            m_EndDate = endDate;
            m_StartDate = m_IsMilestone ? endDate : ComputeStart(endDate, m_Duration);
            OnChanged();
        }

        #endregion

        #region calendar arithmetic

        /// <summary>
        /// End of a task of the given working duration starting at start.
        /// </summary>
        public DateTime ComputeEnd(DateTime start, TimeSpan duration)
        {
            if (start == DateTime.MaxValue || start == DateTime.MinValue) return start;
            if (duration <= TimeSpan.Zero) return start;
            switch (m_DurationType)
            {
                case DurationTypes.FullWorkingDays:
                    return WorkingTimeCalculator.AddWorkingDays(WorkingTime, start, duration.TotalDays);
                case DurationTypes.TotalWorkingHours:
                    return WorkingTimeCalculator.AddWorkingTime(WorkingTime, start, duration);
                default:
                    return SafeAdd(start, duration);
            }
        }

        /// <summary>
        /// Start of a task of the given working duration ending at end.
        /// </summary>
        public DateTime ComputeStart(DateTime end, TimeSpan duration)
        {
            if (end == DateTime.MaxValue || end == DateTime.MinValue) return end;
            if (duration <= TimeSpan.Zero) return end;
            switch (m_DurationType)
            {
                case DurationTypes.FullWorkingDays:
                    return WorkingTimeCalculator.AddWorkingDays(WorkingTime, end, -duration.TotalDays);
                case DurationTypes.TotalWorkingHours:
                    return WorkingTimeCalculator.AddWorkingTime(WorkingTime, end, -duration);
                default:
                    return SafeAdd(end, -duration);
            }
        }

        /// <summary>
        /// Working duration between two dates in the unit of DurationType.
        /// </summary>
        public TimeSpan ComputeDuration(DateTime start, DateTime end)
        {
            if (end <= start || start == DateTime.MaxValue || end == DateTime.MinValue || start == DateTime.MinValue || end == DateTime.MaxValue) return TimeSpan.Zero;
            switch (m_DurationType)
            {
                case DurationTypes.FullWorkingDays:
                    return TimeSpan.FromDays(WorkingTimeCalculator.WorkingDaysInRange(WorkingTime, start, end));
                case DurationTypes.TotalWorkingHours:
                    return WorkingTimeCalculator.WorkingHoursInRange(WorkingTime, start, end);
                default:
                    return end - start;
            }
        }

        private static DateTime SafeAdd(DateTime d, TimeSpan t)
        {
            try
            {
                return d.Add(t);
            }
            catch (ArgumentOutOfRangeException)
            {
                return t > TimeSpan.Zero ? DateTime.MaxValue : DateTime.MinValue;
            }
        }

        /// <summary>
        /// Moves a date by a delay given in the unit of delayDurationType (days of work, hours of
        /// work or elapsed days), forward or backward, through the task's calendar. A zero delay
        /// leaves the date as it is.
        /// </summary>
        public DateTime ShiftDate(DateTime date, double delay, DurationTypes delayDurationType, ShiftDirections direction)
        {
            if (date == DateTime.MinValue || date == DateTime.MaxValue || delay == 0 || double.IsNaN(delay)) return date;
            double signed = direction == ShiftDirections.Forward ? delay : -delay;
            switch (delayDurationType)
            {
                case DurationTypes.FullWorkingDays:
                    return WorkingTimeCalculator.AddWorkingDays(WorkingTime, date, signed);
                case DurationTypes.TotalWorkingHours:
                    return WorkingTimeCalculator.AddWorkingTime(WorkingTime, date, TimeSpan.FromHours(signed));
                default:
                    return SafeAdd(date, TimeSpan.FromDays(signed));
            }
        }

        /// <summary>
        /// First date at or after date at which the task can start working.
        /// </summary>
        public DateTime ShiftStartDate(DateTime date)
        {
            if (date == DateTime.MinValue || date == DateTime.MaxValue) return date;
            switch (m_DurationType)
            {
                case DurationTypes.FullWorkingDays:
                    return WorkingTimeCalculator.NextWorkingDayStart(WorkingTime, date);
                case DurationTypes.TotalWorkingHours:
                    return WorkingTimeCalculator.NextWorkingTime(WorkingTime, date);
                default:
                    return date;
            }
        }

        /// <summary>
        /// Last date at or before date at which the task can end working (a date inside
        /// non-working time goes back to the end of the working time before it).
        /// </summary>
        public DateTime ShiftEndDate(DateTime date)
        {
            if (date == DateTime.MinValue || date == DateTime.MaxValue) return date;
            switch (m_DurationType)
            {
                case DurationTypes.FullWorkingDays:
                    return WorkingTimeCalculator.PreviousWorkingDayEnd(WorkingTime, date);
                case DurationTypes.TotalWorkingHours:
                    return WorkingTimeCalculator.PreviousWorkingTime(WorkingTime, date);
                default:
                    return date;
            }
        }

        #endregion

        #region rules

        /// <summary>
        /// Makes the task obey its own constraints. Forward applies the earliest start/end and
        /// moves the start to working time; Backward applies the latest end/start and moves the
        /// end back to working time. The duration is kept.
        /// </summary>
        public void ShiftTaskWithRules(ShiftDirections direction)
        {
            if (m_StartDate == DateTime.MaxValue || m_EndDate == DateTime.MinValue) return;
            if (direction == ShiftDirections.Forward)
            {
                if (m_EarliestStartDate != DateTime.MinValue && m_StartDate < m_EarliestStartDate)
                {
                    SetStartDateKeepDuration(m_EarliestStartDate);
                }
                if (m_EarliestEndDate != DateTime.MinValue && m_EndDate < m_EarliestEndDate)
                {
                    SetEndDateKeepDuration(m_EarliestEndDate);
                }
                DateTime s = ShiftStartDate(m_StartDate);
                if (s != m_StartDate) SetStartDateKeepDuration(s);
            }
            else
            {
                if (m_LatestEndDate != DateTime.MaxValue && m_EndDate > m_LatestEndDate)
                {
                    SetEndDateKeepDuration(m_LatestEndDate);
                }
                if (m_LatestStartDate != DateTime.MaxValue && m_StartDate > m_LatestStartDate)
                {
                    SetStartDateKeepDuration(m_LatestStartDate);
                }
                DateTime e = ShiftEndDate(m_EndDate);
                if (e != m_EndDate) SetEndDateKeepDuration(e);
            }
        }

        /// <summary>
        /// Flags the task when its start breaks the earliest/latest start.
        /// </summary>
        public void SetStartRuleErrors()
        {
            if ((m_EarliestStartDate != DateTime.MinValue && m_StartDate < m_EarliestStartDate)
                || (m_LatestStartDate != DateTime.MaxValue && m_StartDate > m_LatestStartDate))
            {
                HasRuleErrors = true;
            }
        }

        /// <summary>
        /// Flags the task when its end breaks the earliest/latest end.
        /// </summary>
        public void SetEndRuleErrors()
        {
            if ((m_EarliestEndDate != DateTime.MinValue && m_EndDate < m_EarliestEndDate)
                || (m_LatestEndDate != DateTime.MaxValue && m_EndDate > m_LatestEndDate))
            {
                HasRuleErrors = true;
            }
        }

        public void ResetCPMParams()
        {
            cpm_ES = DateTime.MinValue;
            cpm_LE = DateTime.MaxValue;
        }

        #endregion

        #region recalculation

        public void Recalculate(bool KeepDuration)
        {
            Recalculate(KeepDuration, TaskShiftModes.fromLeft);
        }

        /// <summary>
        /// Works the dates and the duration out again (after a calendar, unit or type change).
        /// Static tasks keep their dates; the other types keep their duration when KeepDuration
        /// is set. A FixedWork task takes its duration from its work and units.
        /// </summary>
        public void Recalculate(bool KeepDuration, TaskShiftModes ShiftMode)
        {
            if (m_StartDate == DateTime.MaxValue || m_EndDate == DateTime.MinValue) return;
            DateTime oldStart = m_StartDate, oldEnd = m_EndDate;
            TimeSpan oldDuration = m_Duration;
            if (m_IsMilestone)
            {
                m_EndDate = m_StartDate;
            }
            else if (m_TaskType == TaskTypes.FixedWork && m_Work > TimeSpan.Zero)
            {
                m_Duration = TimeSpan.FromTicks((long)(m_Work.Ticks / TotalUnits));
                if (ShiftMode == TaskShiftModes.fromLeft) m_EndDate = ComputeEnd(m_StartDate, m_Duration);
                else m_StartDate = ComputeStart(m_EndDate, m_Duration);
            }
            else if (KeepDuration && KeepsDurationOnMove)
            {
                if (ShiftMode == TaskShiftModes.fromLeft) m_EndDate = ComputeEnd(m_StartDate, m_Duration);
                else m_StartDate = ComputeStart(m_EndDate, m_Duration);
            }
            else
            {
                if (m_EndDate < m_StartDate) m_EndDate = m_StartDate;
                m_Duration = ComputeDuration(m_StartDate, m_EndDate);
                if (m_TaskType == TaskTypes.FixedWork) m_Work = WorkFromDuration(m_Duration);
            }
            if (oldStart != m_StartDate || oldEnd != m_EndDate || oldDuration != m_Duration) OnChanged();
        }

        /// <summary>
        /// Rounds start and end to the task's granularity (start down, end up) and counts the
        /// duration again.
        /// </summary>
        public void SetDatesToGranularity()
        {
            if (m_StartDate == DateTime.MaxValue || m_EndDate == DateTime.MinValue) return;
            DateTime s = GranularityHelpers.FloorDate(m_StartDate, Granularity);
            DateTime e = m_IsMilestone ? s : GranularityHelpers.CeilDate(m_EndDate, Granularity);
            if (!m_IsMilestone && e <= s) e = s.Add(GranularityHelpers.MinTimespanForGranularity(Granularity));
            if (s != m_StartDate || e != m_EndDate)
            {
                m_StartDate = s;
                m_EndDate = e;
                if (!m_IsMilestone) m_Duration = ComputeDuration(s, e);
                OnChanged();
            }
        }

        /// <summary>
        /// Sum of the units of the assigned resources; 1 when none is assigned.
        /// </summary>
        public double TotalUnits
        {
            get
            {
                double units = 0;
                if (m_Resources != null)
                {
                    foreach (ResourceRelation rel in m_Resources)
                    {
                        if (rel.Unit > 0) units += rel.Unit;
                    }
                }
                return units > 0 ? units : 1;
            }
        }

        private TimeSpan WorkFromDuration(TimeSpan duration)
        {
            return TimeSpan.FromTicks((long)(duration.Ticks * TotalUnits));
        }

        #endregion
    }
}
