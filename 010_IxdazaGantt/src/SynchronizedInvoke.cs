using System;
using System.ComponentModel;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Provides static methods to execute a delegate synchronized.
    /// </summary>
    public static class SynchronizedInvoke
    {
        /// <summary>
        /// Invokes a specified delegate synchronized.
        /// </summary>
        /// <param name="sync">The <see cref="ISynchronizeInvoke"/> used when calling synchronized.</param>
        /// <param name="action">The synchronized action to invoke.</param>
        public static void Invoke(ISynchronizeInvoke sync, Action action)
        {
            Invoke(sync, action, null);
        }

        /// <summary>
        /// Asynchronously invokes a specified delegate synchronized.
        /// </summary>
        /// <param name="sync">The <see cref="ISynchronizeInvoke"/> used when calling synchronized.</param>
        /// <param name="action">The asynchronously, synchronized action to invoke.</param>
        public static void BeginInvoke(ISynchronizeInvoke sync, Action action)
        {
            BeginInvoke(sync, action, null);
        }

        /// <summary>
        /// Invokes a specified delegate synchronized with the given arguments.
        /// </summary>
        /// <param name="sync">The <see cref="ISynchronizeInvoke"/> used when calling synchronized.</param>
        /// <param name="action">The synchronized action to invoke.</param>
        /// <param name="args">The arguments to pass to the calling action.</param>
        public static void Invoke(ISynchronizeInvoke sync, Action action, object[] args)
        {
            // Calls directly only on the owning thread with no arguments. Otherwise it marshals
            // through ISynchronizeInvoke, which blocks here until the action completes.
            if (!sync.InvokeRequired && args == null)
            {
                action();
            }
            else
            {
                sync.Invoke(action, args);
            }
        }

        /// <summary>
        /// Asynchronously invokes a specified delegate synchronized with the given arguments.
        /// </summary>
        /// <param name="sync">The <see cref="ISynchronizeInvoke"/> used when calling synchronized.</param>
        /// <param name="action">The asynchronously, synchronized action to invoke.</param>
        /// <param name="args">The arguments to pass to the calling action.</param>
        public static void BeginInvoke(ISynchronizeInvoke sync, Action action, object[] args)
        {
            // On the owning thread with no arguments the action runs at once, before this returns,
            // so it is not deferred.
            if (!sync.InvokeRequired && args == null)
            {
                action();
            }
            else
            {
                sync.BeginInvoke(action, args);
            }
        }
    }
}
