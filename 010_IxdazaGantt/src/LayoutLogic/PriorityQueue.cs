using System;

namespace Ixdaza.Gantt.LayoutLogic
{
  /// <summary>
  /// An efficient priority queue. Also known as a binary heap.
  /// See: http://en.wikipedia.org/wiki/Binary_heap
  /// </summary>
  [Serializable]
    internal class PriorityQueue<T>
    {
        #region Constructors

        /// <summary>
        /// Create new priority queue
        /// </summary>
        public PriorityQueue()
            : this(new System.Comparison<T>(System.Collections.Generic.Comparer<T>.Default.Compare))
        {
        }

        /// <summary>
        /// Binary min-heap stored in a list: children of index p sit at 2p+1 and 2p+2, its parent
        /// at (p-1)/2. The smallest item by the comparer is at index 0; equal items keep no
        /// particular order.
        /// </summary>
        private System.Collections.Generic.List<T> m_List = new System.Collections.Generic.List<T>();
        private System.Comparison<T> m_Comparer;

        /// <summary>
        /// Create new priority queue with given element comparer
        /// </summary>
        /// <param name="comparer"></param>
        public PriorityQueue(System.Collections.Generic.IComparer<T> comparer)
        {
            // A null comparer throws here, when Compare is read.
            m_Comparer = comparer.Compare;
        }

        /// <summary>
        /// Create new priority queue with given element comparer
        /// </summary>
        /// <param name="comparer"></param>
        public PriorityQueue(System.Comparison<T> comparer)
        {
            m_Comparer = comparer;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Number of items in the queue
        /// </summary>
        public int Count
        {
            get
            {
                return m_List.Count;
            }
        }

        /// <summary>
        /// Is the queue empty?
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                return m_List.Count == 0;
            }
        }

        #endregion

        #region Normal operations

        /// <summary>
        /// Push an item onto the priority queue (increases Q.Count).
        /// Runs in O(log n) time.
        /// </summary>
        /// <param name="item">Item to insert</param>
        /// <returns>Final index of the inserted item</returns>
        public int Push(T item)
        {
            // Sift up: the new item starts at the end and is swapped with its parent while
            // strictly smaller. E.g. pushing 1 into [2,5,4] puts it at index 3, swaps it with 5 at
            // index 1, then with 2 at index 0.
            int p = m_List.Count;

            m_List.Add(item); // E[p] = item;

            while (true)
            {
                // if we have reached the root, we're done.
                if (p == 0) break;

                // get the parent node.
                int p2 = (p - 1) / 2;

                // If parent is less or equal, we're done.
                if (Compare(p, p2) >= 0) break;

                // Otherwise, swap them and update the current position.
                Swap(p, p2);
                p = p2;
            }
            // The returned index only holds until the next Push, Pop or Update.
            return p;
        }

        /// <summary>
        /// Add a range of items to the queue
        /// </summary>
        /// <param name="items">The items to add</param>
        public void PushRange(System.Collections.Generic.IEnumerable<T> items)
        {
            foreach (T item in items) Push(item);
        }

        /// <summary>
        /// Remove the first item from the queue and return it, then update the queue.
        /// </summary>
        /// <returns></returns>
        public T Pop()
        {
            if (IsEmpty)
                throw new System.InvalidOperationException("Cannot pop from empty priority-queue");

            // the final index of the item we are popping.
            int p = 0;

            // The last item moves to the root and is swapped with its smaller child until neither
            // child is smaller. With one item, it overwrites itself and is removed, leaving the
            // queue empty.
            T current = m_List[0]; // = E[p];
            m_List[0] = m_List[m_List.Count - 1]; // E[p] = E[++c];
            m_List.RemoveAt(m_List.Count - 1);

            while (true)
            {
                int p0 = p;

                // left child
                int child0 = 2 * p + 1;

                // right child
                int child1 = child0 + 1;

                // If the left child is smaller, replace current with it.
                if (m_List.Count > child0 && Compare(p, child0) > 0)
                    p = child0;

                // if the right child is smaller than the current choice, replace current with it.
                if (m_List.Count > child1 && Compare(p, child1) > 0)
                    p = child1;

                // if current is not changed, we are done
                if (p == p0) break;

                // otherwise, set the current value and switch to the child position
                Swap(p, p0);
            }

            return current;
        }

        /// <summary>
        /// Return the item with the smallest value, but don't remove it.
        /// 
        /// This runs in constant time.
        /// </summary>
        /// <returns></returns>
        public T Peek()
        {
            if (IsEmpty)
                throw new System.InvalidOperationException("Cannot peek from empty priority-queue");
            return m_List[0];
        }

        #endregion

        #region misc operations

        /// <summary>
        /// Clear all items from the queue
        /// </summary>
        public void Clear()
        {
            m_List.Clear();
        }

        /// <summary>
        /// Update the position of the given item, sorting
        /// by the new item value.
        /// </summary>
        /// <param name="item">The item to update</param>
        public void Update(T item)
        {
            // The item must be in the queue; IndexOf uses Equals, is linear, and returns -1
            // otherwise. Call this after changing a value that the comparer reads.
            Update(m_List.IndexOf(item));
        }

        /// <summary>
        /// Check if the queue contains the given item
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        public bool Contains(T item)
        {
            // Linear search using Equals.
            return m_List.Contains(item);
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Compare two elements inside the queue.
        /// </summary>
        /// <param name="i"></param>
        /// <param name="k"></param>
        /// <returns></returns>
        private int Compare(int i, int k)
        {
            return m_Comparer(m_List[i], m_List[k]);
        }

        /// <summary>
        /// Swap two items in the queue
        /// </summary>
        /// <param name="i"></param>
        /// <param name="k"></param>
        private void Swap(int i, int k)
        {
            T tmp = m_List[i];
            m_List[i] = m_List[k];
            m_List[k] = tmp;
        }

        /// <summary>
        /// Update an item's position in the queue.
        /// </summary>
        /// <param name="i"></param>
        private void Update(int i)
        {
            // Sift up first. If the item moved up, the heap already holds; otherwise it is sifted
            // down.
            int p = i;

            while (true)
            {
                // if we have reached the root, we're done.
                if (p == 0) break;

                // get the parent node.
                int p2 = (p - 1) / 2;

                // If parent is less or equal, we're done.
                if (Compare(p, p2) >= 0) break;

                // Otherwise, swap them and update the current position.
                Swap(p, p2);
                p = p2;
            }

            if (p < i)
                return;

            while (true)
            {
                // start indexes of children.
                int p0 = p;
                int child0 = 2 * p + 1;
                int child1 = child0 + 1;

                // If the left child is smaller, replace current with it.
                if (m_List.Count > child0 && Compare(p, child0) > 0)
                    p = child0;

                // if the right child is smaller than the current choice, replace current with it.
                if (m_List.Count > child1 && Compare(p, child1) > 0)
                    p = child1;

                // if we're in the right spot, we're done.
                if (p == p0) break;

                // otherwise, set the current value and switch to the child position.
                Swap(p, p0);
            }
        }

        #endregion
    }
}
