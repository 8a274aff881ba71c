using System;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// Event arguments for the watch added event of the evaluate dialog.
    /// </summary>
    public class WatchAddedEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the expression to watch.
        /// </summary>
        public string Expression { get; set; }
    }

    /// <summary>
    /// Event arguments for the add to watch click event of the locals window.
    /// </summary>
    public class AddToWatchClickEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the expression to watch.
        /// </summary>
        public string Expression { get; set; }
    }
}
