using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Event data of a cancellable chart action.
    /// </summary>
    public class GanttCancelEventArgs : CancelEventArgs
    {
        public GanttCancelEventArgs()
        {
        }
    }

    /// <summary>
    /// Event data naming the item an event is about. The item can be null (hover over empty
    /// space).
    /// </summary>
    public class GanttItemEventArgs : EventArgs
    {
        private readonly GanttItem m_Item;

        public GanttItemEventArgs(GanttItem item)
        {
            m_Item = item;
        }

        public GanttItem Item
        {
            get { return m_Item; }
        }
    }

    /// <summary>
    /// Event data of a cancellable action on one item.
    /// </summary>
    public class GanttItemCancelEventArgs : GanttItemEventArgs
    {
        private bool m_Cancel;

        public GanttItemCancelEventArgs(GanttItem item)
            : base(item)
        {
        }

        public bool Cancel
        {
            get { return m_Cancel; }
            set { m_Cancel = value; }
        }
    }

    /// <summary>
    /// Item event raised by a mouse action, with the mouse data.
    /// </summary>
    public class GanttItemMouseEventArgs : GanttItemEventArgs
    {
        private readonly MouseEventArgs m_MouseEventArgs;

        public GanttItemMouseEventArgs(GanttItem item, MouseEventArgs e)
            : base(item)
        {
            m_MouseEventArgs = e;
        }

        public MouseEventArgs MouseEventArgs
        {
            get { return m_MouseEventArgs; }
        }

        /// <summary>
        /// The mouse data of the click.
        /// </summary>
        public MouseEventArgs Mouse
        {
            get { return m_MouseEventArgs; }
        }

        public MouseButtons Button
        {
            get { return m_MouseEventArgs == null ? MouseButtons.None : m_MouseEventArgs.Button; }
        }

        public int X
        {
            get { return m_MouseEventArgs == null ? 0 : m_MouseEventArgs.X; }
        }

        public int Y
        {
            get { return m_MouseEventArgs == null ? 0 : m_MouseEventArgs.Y; }
        }
    }

    /// <summary>
    /// Event data of an action of one item on a target item (add to group, add dependency...).
    /// </summary>
    public class GanttItemTargetEventArgs : GanttItemEventArgs
    {
        private readonly GanttItem m_Target;

        public GanttItemTargetEventArgs(GanttItem item, GanttItem target)
            : base(item)
        {
            m_Target = target;
        }

        public GanttItem Target
        {
            get { return m_Target; }
        }
    }

    /// <summary>
    /// Cancellable action of one item on a target item.
    /// </summary>
    public class GanttItemTargetCancelEventArgs : GanttItemTargetEventArgs
    {
        private bool m_Cancel;

        public GanttItemTargetCancelEventArgs(GanttItem item, GanttItem target)
            : base(item, target)
        {
        }

        public bool Cancel
        {
            get { return m_Cancel; }
            set { m_Cancel = value; }
        }
    }

    /// <summary>
    /// Proposed new visible date range of a horizontal scroll; handlers may cancel it.
    /// </summary>
    public class GanttStartEndCancelEventArgs : GanttCancelEventArgs
    {
        private readonly DateTime m_StartDate;
        private readonly DateTime m_EndDate;
        private readonly HorizontalScrollActions m_Action;

        public GanttStartEndCancelEventArgs(DateTime startDate, DateTime endDate, HorizontalScrollActions action)
        {
            m_StartDate = startDate;
            m_EndDate = endDate;
            m_Action = action;
        }

        public DateTime StartDate
        {
            get { return m_StartDate; }
        }

        public DateTime EndDate
        {
            get { return m_EndDate; }
        }

        public HorizontalScrollActions Action
        {
            get { return m_Action; }
        }
    }

    /// <summary>
    /// Raised after the visible date range changed.
    /// </summary>
    public class GanttHorizontalScrollEventArgs : EventArgs
    {
        private readonly HorizontalScrollActions m_Action;

        public GanttHorizontalScrollEventArgs(HorizontalScrollActions action)
        {
            m_Action = action;
        }

        public HorizontalScrollActions Action
        {
            get { return m_Action; }
        }
    }

    /// <summary>
    /// Drawing event of the whole chart or its header.
    /// </summary>
    public class GanttDrawEventArgs : EventArgs
    {
        private readonly Graphics m_Graphics;
        private readonly Rectangle m_Bounds;

        public GanttDrawEventArgs(Graphics graphics, Rectangle bounds)
        {
            m_Graphics = graphics;
            m_Bounds = bounds;
        }

        public Graphics Graphics
        {
            get { return m_Graphics; }
        }

        public Rectangle Bounds
        {
            get { return m_Bounds; }
        }
    }

    /// <summary>
    /// Drawing event of one item; Cancel skips the rest of the item's drawing.
    /// </summary>
    public class GanttItemDrawEventArgs : GanttItemCancelEventArgs
    {
        private readonly Graphics m_Graphics;
        private readonly Rectangle m_Bounds;

        public GanttItemDrawEventArgs(GanttItem item, Graphics graphics, Rectangle bounds)
            : base(item)
        {
            m_Graphics = graphics;
            m_Bounds = bounds;
        }

        public Graphics Graphics
        {
            get { return m_Graphics; }
        }

        public Rectangle Bounds
        {
            get { return m_Bounds; }
        }
    }

    /// <summary>
    /// Drawing event of the relation line from one task to another.
    /// </summary>
    public class GanttRelationDrawEventArgs : GanttCancelEventArgs
    {
        private readonly TaskItem m_FromTask;
        private readonly TaskItem m_ToTask;
        private readonly Graphics m_Graphics;
        private readonly Rectangle m_Bounds;
        private readonly bool m_IsCriticalPath;

        public GanttRelationDrawEventArgs(TaskItem fromTask, TaskItem toTask, Graphics graphics, Rectangle bounds, bool isCriticalPath)
        {
            m_FromTask = fromTask;
            m_ToTask = toTask;
            m_Graphics = graphics;
            m_Bounds = bounds;
            m_IsCriticalPath = isCriticalPath;
        }

        public TaskItem FromTask
        {
            get { return m_FromTask; }
        }

        public TaskItem ToTask
        {
            get { return m_ToTask; }
        }

        public Graphics Graphics
        {
            get { return m_Graphics; }
        }

        public Rectangle Bounds
        {
            get { return m_Bounds; }
        }

        public bool IsCriticalPath
        {
            get { return m_IsCriticalPath; }
        }
    }

    /// <summary>
    /// Asks a handler for the text shown with an item (ItemTextDisplayModes.Custom).
    /// </summary>
    public class GanttItemTextEventArgs : GanttItemEventArgs
    {
        private string m_Text;

        public GanttItemTextEventArgs(GanttItem item)
            : base(item)
        {
            m_Text = item == null ? "" : item.Text;
        }

        public string Text
        {
            get { return m_Text; }
            set { m_Text = value; }
        }
    }

    /// <summary>
    /// Status text for the host's status bar. Level names the status slot.
    /// </summary>
    public class GanttStatusEventArgs : EventArgs
    {
        private readonly string m_StatusText;
        private readonly bool m_ShowWaitCursor;
        private readonly int m_Level;

        public GanttStatusEventArgs(string statusText, bool showWaitCursor, int level)
        {
            m_StatusText = statusText;
            m_ShowWaitCursor = showWaitCursor;
            m_Level = level;
        }

        public string StatusText
        {
            get { return m_StatusText; }
        }

        public bool ShowWaitCursor
        {
            get { return m_ShowWaitCursor; }
        }

        public int Level
        {
            get { return m_Level; }
        }
    }
}
