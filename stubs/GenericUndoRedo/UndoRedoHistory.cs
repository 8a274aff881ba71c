// Stand-in for the GenericUndoRedo library (UndoRedoHistory<T>): only the members the Gantt
// control (part 010) calls. Keeps an undo stack and a redo stack of mementos for one subject,
// a separate "isolated" slot, and tracks whether the current state differs from the saved one.
using System;
using System.Collections.Generic;

namespace GenericUndoRedo
{
    /// <summary>
    /// Undo/redo history of one subject. Do stores the state before a change; Undo and Redo
    /// swap stored states with the subject's current state.
    /// </summary>
    public class UndoRedoHistory<T>
    {
        /// <summary>Number of undo steps kept when the caller names no capacity.</summary>
        public const int DefaultCapacity = 100;

        private readonly T m_Subject;
        private readonly int m_Capacity;
        // Front of the list = most recent step.
        private readonly LinkedList<IMemento<T>> m_UndoStack = new LinkedList<IMemento<T>>();
        private readonly Stack<IMemento<T>> m_RedoStack = new Stack<IMemento<T>>();
        private IMemento<T> m_Isolated;
        private bool m_CurrentModified;

        public UndoRedoHistory(T subject)
            : this(subject, DefaultCapacity)
        {
        }

        public UndoRedoHistory(T subject, int capacity)
        {
            m_Subject = subject;
            m_Capacity = Math.Max(1, capacity);
        }

        public bool CanUndo
        {
            get { return m_UndoStack.Count > 0; }
        }

        public bool CanRedo
        {
            get { return m_RedoStack.Count > 0; }
        }

        public int UndoCount
        {
            get { return m_UndoStack.Count; }
        }

        public int RedoCount
        {
            get { return m_RedoStack.Count; }
        }

        /// <summary>
        /// True when the subject's current state differs from the last saved state, as far as
        /// this history knows (it changes on SetHistoryModified, Undo and Redo).
        /// </summary>
        public bool Modified
        {
            get { return m_CurrentModified; }
        }

        /// <summary>
        /// Stores a state taken before a change. The redo steps are dropped, and the oldest undo
        /// step is dropped when the capacity is exceeded.
        /// </summary>
        public void Do(IMemento<T> memento)
        {
            if (memento == null) throw new ArgumentNullException("memento");
            MarkLikeCurrent(memento);
            m_UndoStack.AddFirst(memento);
            while (m_UndoStack.Count > m_Capacity)
            {
                m_UndoStack.RemoveLast();
            }
            m_RedoStack.Clear();
        }

        public void Undo()
        {
            if (!CanUndo) throw new InvalidOperationException("Nothing to undo.");
            IMemento<T> memento = m_UndoStack.First.Value;
            m_UndoStack.RemoveFirst();
            IMemento<T> inverse = memento.Restore(m_Subject);
            MarkLikeCurrent(inverse);
            m_RedoStack.Push(inverse);
            m_CurrentModified = memento.IsModified();
        }

        public void Redo()
        {
            if (!CanRedo) throw new InvalidOperationException("Nothing to redo.");
            IMemento<T> memento = m_RedoStack.Pop();
            IMemento<T> inverse = memento.Restore(m_Subject);
            MarkLikeCurrent(inverse);
            m_UndoStack.AddFirst(inverse);
            m_CurrentModified = memento.IsModified();
        }

        /// <summary>
        /// Keeps a state in the isolated slot, apart from the undo and redo steps.
        /// </summary>
        public void DoIsolated(IMemento<T> memento)
        {
            MarkLikeCurrent(memento);
            m_Isolated = memento;
        }

        /// <summary>
        /// Puts the state of the isolated slot back into the subject. The slot keeps its state
        /// and the undo and redo steps are left alone. Does nothing when the slot is empty.
        /// </summary>
        public void RedoIsolated()
        {
            if (m_Isolated == null) return;
            m_Isolated.Restore(m_Subject);
            m_CurrentModified = m_Isolated.IsModified();
        }

        /// <summary>
        /// Turns the isolated state into a regular undo step and empties the slot.
        /// </summary>
        public void SetUndoFromIsolated()
        {
            if (m_Isolated == null) return;
            IMemento<T> memento = m_Isolated;
            m_Isolated = null;
            m_UndoStack.AddFirst(memento);
            while (m_UndoStack.Count > m_Capacity)
            {
                m_UndoStack.RemoveLast();
            }
            m_RedoStack.Clear();
        }

        public void ClearIsolated()
        {
            m_Isolated = null;
        }

        /// <summary>Drops every undo and redo step and the isolated state.</summary>
        public void Clear()
        {
            m_UndoStack.Clear();
            m_RedoStack.Clear();
            m_Isolated = null;
        }

        /// <summary>Marks the current state as differing from the saved one.</summary>
        public void SetHistoryModified()
        {
            m_CurrentModified = true;
        }

        /// <summary>
        /// Called after a save: the current state is the saved one, so every stored state now
        /// differs from it.
        /// </summary>
        public void ResetCurrentModified()
        {
            m_CurrentModified = false;
            foreach (IMemento<T> m in m_UndoStack) m.SetModified();
            foreach (IMemento<T> m in m_RedoStack) m.SetModified();
            if (m_Isolated != null) m_Isolated.SetModified();
        }

        private void MarkLikeCurrent(IMemento<T> memento)
        {
            if (memento == null) return;
            if (m_CurrentModified) memento.SetModified();
            else memento.ResetModified();
        }
    }
}
