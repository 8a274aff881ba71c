/*
 * Fills a Gantt control with random test data: bars, dependencies between tasks, groups, end date
 * limits and calendars. Every method draws from one Random seeded from the tick count, so each run
 * produces different data. Relations, groups and constraints pick from tasks and groups already
 * present, so bars should be added first. Most methods wrap their changes in SuspendItemLayout and
 * ResumeItemLayout so that layout runs once per batch.
 */
using System.Collections.Generic;

namespace Ixdaza.Gantt
{
    public class GanttTesting
	{
		private Gantt  m_GanttControl = null;
        private System.Random rnd;
		/// <summary>
		/// When set, each new random bar gets this ASAP value.
		/// </summary>
		public bool AllASAP = false;

        public GanttTesting(Gantt ganttControl)
        {
            m_GanttControl = ganttControl;

            int seed = System.Environment.TickCount;
            rnd = new System.Random(seed);
        }

        public void AddRandomBars(int Count, int minYear, int maxYear, int maxDurationDays)
        {

            ColorCycler cc = new ColorCycler();

            m_GanttControl.SuspendItemLayout();

			for(int i=1; i<Count+1; i++)
			{
				// The upper bounds of Random.Next are exclusive. Years therefore run from minYear
				// to maxYear minus one, days from 1 to 27 (valid in every month), and durations
				// from 1 to maxDurationDays minus one.
				int year = rnd.Next(minYear, maxYear);
                int month = rnd.Next(1, 13);
                int day = rnd.Next(1, 28);

				int duration = rnd.Next(1, maxDurationDays);

                System.DateTime dt1 = new System.DateTime(year, month, day);
                System.DateTime dt2 = dt1.AddDays(duration);

                Ixdaza.Gantt.TaskItem t = m_GanttControl.AddTask(dt1, dt2, "Random Task " + i.ToString());
				t.ASAP = AllASAP;
				// Picks any calendar in the list, so CalendarList must hold at least one entry; a
				// resource calendar is rejected by setting the key back to null.
				t.CalendarKey = m_GanttControl.CalendarList[rnd.Next (0, m_GanttControl.CalendarList.Count)].Key;
				if((t.Calendar!= null) && (t.Calendar.IsResourceCalendar))
				{
					t.CalendarKey = null;
				}
				// Enum values are made by casting 0 to 3 and 0 to 1, so this depends on those
				// enums' numeric values.
				t.TaskType = (TaskItem.TaskTypes)rnd.Next(0, 4);
				t.DurationType = (TaskItem.DurationTypes)rnd.Next(0, 2);
			}
            m_GanttControl.ResumeItemLayout();
        }

        public void AddRandomRelations(int Count)
        {
			m_GanttControl.SuspendItemLayout();

			for(int i=1; i<Count+1; i++)
            {

                // Needs at least two tasks, because the loop keeps drawing until it gets a task
                // other than t1.
                Ixdaza.Gantt.TaskItem t1 = m_GanttControl.Tasks[rnd.Next(0, m_GanttControl.Tasks.Count)];
				Ixdaza.Gantt.TaskItem t2 = t1;
				while(t2 == t1)
				{
					t2 = m_GanttControl.Tasks[rnd.Next(0, m_GanttControl.Tasks.Count)];
				}
				// The delay lies between 0 and 10 and is negated half the time.
				double delay = rnd.NextDouble()*10;
				if (rnd.Next(2) > 0)
				{
					delay *= -1;
				}
				// AddDependence can return null, in which case no relation type is set.
				TaskRelation tr = t1.AddDependence(t2, delay);
				if(tr != null)
				{
					tr.DelayDurationType = (Ixdaza.Gantt.TaskItem.DurationTypes)rnd.Next(0, 2);
                    switch (rnd.Next(0, 4))
                    {
                        case 0:
                            tr.TaskRelationType = Ixdaza.Gantt.TaskRelationTypes.EndStart;
                            break;
                        case 1:
                            tr.TaskRelationType = Ixdaza.Gantt.TaskRelationTypes.EndEnd;
                            break;
                        case 2:
                            tr.TaskRelationType = Ixdaza.Gantt.TaskRelationTypes.StartStart;
                            break;
                        case 3:
                            tr.TaskRelationType = Ixdaza.Gantt.TaskRelationTypes.StartEnd;
                            break;
                    }
				}
			}
			m_GanttControl.ResumeItemLayout();
		}

        public void AddRandomGroups(int Count, int maxTaskChildCount, int maxGroupChildCount)
        {
			m_GanttControl.SuspendItemLayout();
			
			for(int i=1; i<Count+1; i++)
			{
                Ixdaza.Gantt.GroupItem g = m_GanttControl.AddGroup("Group " + i.ToString());
				
				for(int c=0; c<rnd.Next(0, maxTaskChildCount); c++)
				{
					g.AddChild(m_GanttControl.Tasks[rnd.Next(0, m_GanttControl.Tasks.Count-1)]);
				}
				
				// Adding a group as a child can throw; such failures are ignored and the loop
				// carries on.
				for(int c=maxGroupChildCount/2; c<rnd.Next(0, maxGroupChildCount); c++)
				{
					try
					{
						g.AddChild(m_GanttControl.Groups[rnd.Next(0, m_GanttControl.Groups.Count-1)]);
					}
					catch
					{
						;
					}
				}
			}
			m_GanttControl.ResumeItemLayout();
		}

        public void AddRandomEndDateConstraints(int Count)
        {
            int ti;
            TaskItem t;

            // Pins the latest end date to the current end date. The same task may be picked more
            // than once, and layout is not suspended here.
            for (int i = 0; i < Count; i++)
            {
				ti = rnd.Next (m_GanttControl.Tasks.Count);
				t = m_GanttControl.Tasks[ti];
				t.LatestEndDate = t.EndDate;

            }
		}

		public void AddRandomCalendars(int Count)
		{
			m_GanttControl.SuspendItemLayout();
			//clear existing calendars
			m_GanttControl.CalendarList.Clear();
            // Only the default calendar survives the reset, and each new calendar inherits from
            // the control's DefaultCalendar.
            m_GanttControl.CalendarList.AddDefaultCalendar();

			for(int i=0; i<Count; i++)
			{
				Ixdaza.Gantt.Calendars.Calendar _calendar = new Ixdaza.Gantt.Calendars.Calendar();
				
				foreach(System.DayOfWeek d in System.Enum.GetValues(typeof(System.DayOfWeek)))
				{
					// One day in four is made non-working; the rest get working hour ranges.
					if(rnd.Next (4) == 1)
					{
						_calendar.SetWorkingDay (d, false);
					}
					else
					{
						List<Ixdaza.Gantt.Calendars.WorkingHour > hours = new List<Ixdaza.Gantt.Calendars.WorkingHour> ();
						for(int n=0; n<rnd.Next (2, 4); n++)
						{
                            // The start hour runs from 0 to 22 and the end hour from start plus
                            // one to 24. Either may gain half an hour, and the end still stays
                            // after the start.
                            double h1 = rnd.Next(0, 23);
                            double h2 = rnd.Next((int)h1+1, 25);
                            if (rnd.Next(4) == 1)
							{
								h1 += 0.5;
							}
							if(rnd.Next (4) == 1)
							{
								h2 += 0.5;
							}
							_calendar.AddWorkingHour (d, new Ixdaza.Gantt.Calendars.WorkingHour (h1, h2));
							hours.Add (new Ixdaza.Gantt.Calendars.WorkingHour (h1, h2));
						}
						_calendar.SetWorkingDay (d, true);
					}
				}
				_calendar.InheritedCalendarKey = m_GanttControl.DefaultCalendar.Key;
                _calendar.Text = "Random Calendar " + i.ToString();
				m_GanttControl.CalendarList.Add (_calendar);
			}
			m_GanttControl.ResumeItemLayout();
		}
	}
}
