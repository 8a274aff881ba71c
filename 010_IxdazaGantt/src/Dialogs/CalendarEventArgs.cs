/*
 * Event argument types that pass a Calendar to handlers, plus a subclass that adds a writable
 * Cancel flag.
 */
using System;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt.Dialogs
{
    /// <summary>
    /// Calendar Event Args
    /// </summary>
    public class CalendarEventArgs : EventArgs
    {
        /// <summary>
        /// Assigned only in the constructor and read back through the Calendar property.
        /// </summary>
        protected Calendar m_Calendar;

        public CalendarEventArgs(Calendar calendar)
        {
            m_Calendar = calendar;
        }

        #region Properties

        public Calendar Calendar
        {
            get { return m_Calendar; }
        }

        #endregion

    }

    /// <summary>
    /// Cancellable Calendar Event Args
    /// </summary>
    public class CalendarCancelEventArgs : CalendarEventArgs
    {
        /// <summary>
        /// Starts false because the constructor never sets it; only an assignment through Cancel
        /// changes it.
        /// </summary>
        private bool m_bCancel;

        public CalendarCancelEventArgs(Calendar calendar)
            : base(calendar)
        {
        }

        #region Properties

        public bool Cancel
        {
            get { return m_bCancel; }
            set { m_bCancel = value; }
        }

        #endregion
    }

}
