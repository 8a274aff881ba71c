/*
 * Orders tasks topologically by repeated passes. Each pass gives the next index, starting at 1, to
 * every remaining task whose dependencies have all been removed, then removes that task. A pass
 * that removes nothing means the remaining tasks depend on each other or on tasks outside the
 * collection; they get topo_index -1 and Sort returns false.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Ixdaza.Gantt.LayoutLogic
{
    /// <summary>
    /// Methods to topological sort tasks
    /// </summary>
    public class TopoSort
    {
        private List<TaskItem> U;
        private int index;
        private Dictionary<string, bool> dicRemoved;

        private bool cycle;

        /// <summary>
        /// Topological sort of tasks. Returns false if cycles in the list exist.
        /// </summary>
        /// <param name="tasks"></param>
        /// <returns></returns>
        public bool Sort(TaskItemCollection tasks)
        {
            U = new List<TaskItem>(tasks.Count);
            U.AddRange(tasks);

            index = 0;
            dicRemoved = new Dictionary<string, bool>();

            while (U.Count > 0)
            {
                cycle = true;

                // Iterating backwards keeps the loop index valid while topo removes tasks from U.
                for (int i = U.Count - 1; i >= 0; i--)
                {
                    topo(U[i]);
                }

                if (cycle)
                {
                    foreach (TaskItem t in U)
                    {
                        t.topo_index = -1;
                    }
                    return false;
                }
            }

            U.Clear();
            dicRemoved.Clear();
            return true;
        }

        private void topo(TaskItem task)
        {
            int deg = 0;

            foreach (TaskRelation td in task.Dependencies)
            {
                if (!dicRemoved.ContainsKey(td.Task.Key)) deg++;
            }

            if (deg == 0)
            {
                index++;
                task.topo_index = index;

                // The key check stops a duplicate Key from throwing on Add.
                if (!dicRemoved.ContainsKey(task.Key)) dicRemoved.Add(task.Key, true);
                U.Remove(task);

                cycle = false;
            }
        }
    }
}
