// Stand-in for the GenericUndoRedo library (IMemento<T>): only the members the Gantt control
// (part 010) calls. A memento holds one snapshot of a subject and can put it back.
namespace GenericUndoRedo
{
    /// <summary>
    /// One stored state of a subject of type T.
    /// </summary>
    public interface IMemento<T>
    {
        /// <summary>
        /// Puts the stored state back into target and returns a memento holding the state the
        /// target had just before, so the step can be reversed.
        /// </summary>
        IMemento<T> Restore(T target);

        /// <summary>Marks the stored state as differing from the last saved state.</summary>
        void SetModified();

        /// <summary>True when the stored state differs from the last saved state.</summary>
        bool IsModified();

        /// <summary>Marks the stored state as equal to the last saved state.</summary>
        void ResetModified();
    }
}
