/*
 * Keeps undo snapshots of the chart's task, group, resource, skill and calendar collections as
 * BinaryFormatter byte arrays. The generic base does the serializing and the swap. Each subclass
 * only names the owner property to read and write, and how to build a memento of its own type.
 * Restore is symmetric: it snapshots the collection currently on the owner into a new memento,
 * installs a deserialized copy of its own snapshot, and returns the new memento. The caller can
 * therefore trade undo and redo steps.
 */
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using GenericUndoRedo;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt.History
{
    /// <summary>
    /// Undo step holding a serialized copy of one item collection. Restoring hands a fresh copy
    /// to the owner, so the stored snapshot can be restored any number of times. The restored
    /// collection is not linked to the chart yet: the caller runs FinalizeDeSerialization.
    /// </summary>
    public abstract class CollectionMementoBase<TOwner, TCollection> : IMemento<TOwner>
        where TCollection : class
    {
        /// <summary>
        /// Captured once in the constructor, so later edits to the live collection do not change
        /// what this step restores; it is null when the collection was null.
        /// </summary>
        private readonly byte[] m_Snapshot;
        /// <summary>
        /// Only stored and reported by the three modified-flag methods; nothing here reads it
        /// otherwise.
        /// </summary>
        private bool m_Modified;

        protected CollectionMementoBase(TCollection collection)
        {
            // Serialization happens at construction, so the memento must be created before the
            // change it is meant to undo.
            m_Snapshot = Serialize(collection);
        }

        protected abstract TCollection GetCollection(TOwner owner);
        protected abstract void SetCollection(TOwner owner, TCollection collection);
        protected abstract CollectionMementoBase<TOwner, TCollection> CreateMemento(TCollection collection);

        public IMemento<TOwner> Restore(TOwner target)
        {
            // The current collection is captured before it is replaced; capturing it after
            // SetCollection would snapshot the restored state, and the returned step would undo
            // nothing.
            CollectionMementoBase<TOwner, TCollection> result = CreateMemento(GetCollection(target));
            // Each restore deserializes a new object graph, so the snapshot bytes stay unchanged
            // and the owner never shares objects with another restore.
            SetCollection(target, Deserialize(m_Snapshot));
            return result;
        }

        public void SetModified()
        {
            m_Modified = true;
        }

        public bool IsModified()
        {
            return m_Modified;
        }

        public void ResetModified()
        {
            m_Modified = false;
        }

        internal static byte[] Serialize(TCollection collection)
        {
            // A null collection yields a null snapshot, and Deserialize turns that back into null,
            // so an owner without a collection is restored to null.
            if (collection == null) return null;
            using (MemoryStream ms = new MemoryStream())
            {
                BinaryFormatter bf = new BinaryFormatter();
                bf.Serialize(ms, collection);
                return ms.ToArray();
            }
        }

        internal static TCollection Deserialize(byte[] data)
        {
            if (data == null) return null;
            using (MemoryStream ms = new MemoryStream(data))
            {
                BinaryFormatter bf = new BinaryFormatter();
                // The cast throws if the bytes hold an object of a different type.
                return (TCollection)bf.Deserialize(ms);
            }
        }
    }

    /// <summary>
    /// Binds the generic base to the task collection of an ITaskItemCollectionOwner; the sibling
    /// classes below do the same for groups, resources, skills and calendars.
    /// </summary>
    public class TaskItemCollectionMemento : CollectionMementoBase<ITaskItemCollectionOwner, TaskItemCollection>
    {
        public TaskItemCollectionMemento(TaskItemCollection collection) : base(collection) { }

        protected override TaskItemCollection GetCollection(ITaskItemCollectionOwner owner) { return owner.TaskItemCollection; }
        protected override void SetCollection(ITaskItemCollectionOwner owner, TaskItemCollection collection) { owner.TaskItemCollection = collection; }
        protected override CollectionMementoBase<ITaskItemCollectionOwner, TaskItemCollection> CreateMemento(TaskItemCollection collection) { return new TaskItemCollectionMemento(collection); }
    }

    public class GroupItemCollectionMemento : CollectionMementoBase<IGroupItemCollectionOwner, GroupItemCollection>
    {
        public GroupItemCollectionMemento(GroupItemCollection collection) : base(collection) { }

        protected override GroupItemCollection GetCollection(IGroupItemCollectionOwner owner) { return owner.GroupItemCollection; }
        protected override void SetCollection(IGroupItemCollectionOwner owner, GroupItemCollection collection) { owner.GroupItemCollection = collection; }
        protected override CollectionMementoBase<IGroupItemCollectionOwner, GroupItemCollection> CreateMemento(GroupItemCollection collection) { return new GroupItemCollectionMemento(collection); }
    }

    public class ResourceItemCollectionMemento : CollectionMementoBase<IResourceItemCollectionOwner, ResourceItemCollection>
    {
        public ResourceItemCollectionMemento(ResourceItemCollection collection) : base(collection) { }

        protected override ResourceItemCollection GetCollection(IResourceItemCollectionOwner owner) { return owner.ResourceItemCollection; }
        protected override void SetCollection(IResourceItemCollectionOwner owner, ResourceItemCollection collection) { owner.ResourceItemCollection = collection; }
        protected override CollectionMementoBase<IResourceItemCollectionOwner, ResourceItemCollection> CreateMemento(ResourceItemCollection collection) { return new ResourceItemCollectionMemento(collection); }
    }

    public class SkillItemCollectionMemento : CollectionMementoBase<ISkillItemCollectionOwner, SkillItemCollection>
    {
        public SkillItemCollectionMemento(SkillItemCollection collection) : base(collection) { }

        protected override SkillItemCollection GetCollection(ISkillItemCollectionOwner owner) { return owner.SkillItemCollection; }
        protected override void SetCollection(ISkillItemCollectionOwner owner, SkillItemCollection collection) { owner.SkillItemCollection = collection; }
        protected override CollectionMementoBase<ISkillItemCollectionOwner, SkillItemCollection> CreateMemento(SkillItemCollection collection) { return new SkillItemCollectionMemento(collection); }
    }

    /// <summary>
    /// Calendar variant: the owner property is CalendarItemCollection, while the collection type is
    /// CalendarCollection.
    /// </summary>
    public class CalendarItemCollectionMemento : CollectionMementoBase<ICalendarItemCollectionOwner, CalendarCollection>
    {
        public CalendarItemCollectionMemento(CalendarCollection collection) : base(collection) { }

        protected override CalendarCollection GetCollection(ICalendarItemCollectionOwner owner) { return owner.CalendarItemCollection; }
        protected override void SetCollection(ICalendarItemCollectionOwner owner, CalendarCollection collection) { owner.CalendarItemCollection = collection; }
        protected override CollectionMementoBase<ICalendarItemCollectionOwner, CalendarCollection> CreateMemento(CalendarCollection collection) { return new CalendarItemCollectionMemento(collection); }
    }
}
