namespace Ixdaza.Gantt.Interfaces
{
    /// <summary>
    /// A page of an edit dialog: it is filled from an item, tells whether the user changed it,
    /// and writes its values back.
    /// </summary>
    public interface IItemEditControl
    {
        /// <summary>Fills the controls from the item (the item may be null for list pages).</summary>
        void InitData(Gantt ganttControl, BaseItemText item);

        /// <summary>Writes the values back. FinalSave is false for an intermediate apply.
        /// Returns false when a value is invalid and the dialog must stay open.</summary>
        bool SaveValues(bool FinalSave);

        /// <summary>True when the user changed something since InitData or ResetModified.</summary>
        bool Modified { get; }

        void ResetModified();
    }
}
