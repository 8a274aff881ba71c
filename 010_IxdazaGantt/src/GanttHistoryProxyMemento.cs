/*
 * Wraps a GanttHistoryProxy in an undo/redo memento. The constructor stores a private copy, and
 * Restore puts a fresh copy of it into the owner. Restore also returns a memento of the owner's
 * previous state, so the result can undo the restore.
 */
using System.Runtime.Serialization;
using Ixdaza.Gantt;
using GenericUndoRedo;

namespace Ixdaza.Gantt
{
    class GanttHistoryProxyMemento : IMemento<IGanttHistoryProxyOwner>
    {
        GanttHistoryProxy snapshot;
        protected bool Modified = false;
        public void SetModified()
        {
            Modified = true;
        }
        public bool IsModified()
        {
            return Modified;
        }
        public void ResetModified()
        {
            Modified = false;
        }

        /// <summary>
        /// Copying at construction means later changes to the live proxy do not alter the snapshot.
        /// </summary>
        public GanttHistoryProxyMemento(GanttHistoryProxy p)
        {
            this.snapshot = CopyProxy(p);
        }

        public IMemento<IGanttHistoryProxyOwner> Restore(IGanttHistoryProxyOwner target)
        {
            GanttHistoryProxyMemento result = new GanttHistoryProxyMemento(target.GanttHistoryProxy);
            // A second copy is made so that repeated restores never share the stored snapshot with
            // the target.
            GanttHistoryProxy p = CopyProxy(snapshot);
            target.GanttHistoryProxy = p;
            return result;
        }

        /// <summary>
        /// Makes a deep copy by round-tripping through GetObjectData and the serialization
        /// constructor; null stays null.
        /// </summary>
        private static GanttHistoryProxy CopyProxy(GanttHistoryProxy source)
        {
            if (source == null)
            {
                return null;
            }
            StreamingContext context = new StreamingContext(StreamingContextStates.Other);
            SerializationInfo info = new SerializationInfo(typeof(GanttHistoryProxy), new FormatterConverter());
            source.GetObjectData(info, context);
            return new GanttHistoryProxy(info, context);
        }
    }
}
