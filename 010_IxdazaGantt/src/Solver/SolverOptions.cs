using System;

namespace Ixdaza.Gantt.Solver
{
    /// <summary>
    /// Options of the resource leveling run by the solver dialog.
    /// </summary>
    [Serializable]
    public class SolverOptions
    {
        private bool m_LevelResources = true;
        private bool m_UsePriorities = true;
        private bool m_KeepStartedTasks = true;
        private bool m_OnlySelectedTasks = false;

        /// <summary>
        /// Moves tasks later so no resource carries more than its capacity at any time.
        /// </summary>
        public bool LevelResources
        {
            get { return m_LevelResources; }
            set { m_LevelResources = value; }
        }

        /// <summary>
        /// Among tasks ready at the same date, higher priority tasks are placed first.
        /// </summary>
        public bool UsePriorities
        {
            get { return m_UsePriorities; }
            set { m_UsePriorities = value; }
        }

        /// <summary>
        /// Tasks already under way (some percent done, or done) keep their dates.
        /// </summary>
        public bool KeepStartedTasks
        {
            get { return m_KeepStartedTasks; }
            set { m_KeepStartedTasks = value; }
        }

        /// <summary>
        /// Only the selected tasks may be moved; the others keep their dates but still count
        /// for the resource load.
        /// </summary>
        public bool OnlySelectedTasks
        {
            get { return m_OnlySelectedTasks; }
            set { m_OnlySelectedTasks = value; }
        }
    }
}
