/*
 * Keeps a process-wide registry of client connections grouped by user, and sends messages back to
 * the caller whose connection is registered on the current thread, through that connection's
 * callbacks. Logger sends events and exceptions to replaceable delegates, but only when
 * WebSettings.isWeb is set. ClientConnection.Log writes timestamped lines through the optional
 * LogToFile action. A connection is matched to its sender by the thread ID stored when
 * AddClientConnection ran, so sends must come from that same thread. WorkQueue wraps a
 * BlockingCollection: producers add tasks, AllItemsAdded closes it, and GetResultFromWorkQueue
 * returns null once the queue is closed and drained.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;

namespace Dispatcher
{
    public static class Logger
    {
        /// <summary>
        /// The signature matches LogEventToAzure, so a host can assign its own sink with the same
        /// optional props and metrics.
        /// </summary>
        public delegate void LogEventToAzureAction(string name, Dictionary<string, string> props = null, Dictionary<string, double> metrics = null);
        /// <summary>
        /// Set by the host; if it is still null on the first web-mode call, a no-op lambda takes
        /// its place so the call does not fail.
        /// </summary>
        public static LogEventToAzureAction _logEventToAzure;
        public static Action<Exception> _logExceptionToAzure;

        public static void LogEventToAzure(string name, Dictionary<string, string> props = null, Dictionary<string, double> metrics = null)
        {
            // Outside web mode nothing happens, not even the file log below.
            if (WebSettings.isWeb)
            {
                if (_logEventToAzure == null)
                {
                    _logEventToAzure = (t, l, x) => { };//placeholder function for non initialized init
                }
                // The event name is also written to the file log before it is passed to the sink.
                ClientConnection.Log(name);
                _logEventToAzure(name, props, metrics);
            }
        }

        public static void LogExceptionToAzure(Exception ex)
        {

            // Same gating as events: outside web mode exceptions are dropped here.
            if(WebSettings.isWeb)
            {
                if(_logExceptionToAzure == null)
                {
                    _logExceptionToAzure = (ex2) => { };//placeholder function for non initialized init
                }
                _logExceptionToAzure(ex);
            }
            
            
        }
    }

    /// <summary>
    /// Process-wide static settings; isWeb defaults to false, which turns Logger into a no-op until
    /// a host sets it.
    /// </summary>
    public class WebSettings
    {
        public static bool isWeb = false;

        public static string CacheDirectory = "";
        public static bool IsProduction = false;
    }
    public class ClientConnection
    {
        public Dictionary<string, WorkQueue> WorkQueuesConnection { get; set; } = new Dictionary<string, WorkQueue>();
        /// <summary>
        /// Keyed by string; AddClientConnection carries this dictionary over when a connection ID
        /// is registered again.
        /// </summary>
        public Dictionary<string, WorkQueue> WorkQueuesEstimates { get; set; } = new Dictionary<string, WorkQueue>();
        public string UserID { get; set; }
        public int ThreadID { get; set; }
        /// <summary>
        /// Used by SendDataToClient to push a ClientAction to this connection's caller.
        /// </summary>
        public ClientsCallbacks Callbacks { get; set; }
        public DateTime DateInitialized { get; set; }

        /// <summary>
        /// When null, Log builds its message and then discards it.
        /// </summary>
        public static Action<string> LogToFile { get; set; }

        /// <summary>
        /// Registry keyed by user ID, then by connection ID. Users with no connections left are
        /// removed, so an entry never holds an empty inner dictionary. It is a plain Dictionary
        /// whose reads and writes are all made under ClientConnectionsLock.
        /// </summary>
        static Dictionary<string, Dictionary<string, ClientConnection>> ClientConnections = new Dictionary<string, Dictionary<string, ClientConnection>>();
        static readonly object ClientConnectionsLock = new object();
        /// <summary>
        /// Returns null when either the user or the connection ID is unknown.
        /// </summary>
        public static ClientConnection GetClientConnection(string userID, string connectionID)
        {
            Log("get client connection: " + userID + " c: " + connectionID);
            lock (ClientConnectionsLock)
            {
                if (ClientConnections.ContainsKey(userID))
                {
                    var webColl = ClientConnections[userID];
                    if (webColl.ContainsKey(connectionID))
                        return webColl[connectionID];
                }
            }
            return null;

        }
        public static ClientConnection GetClientConnection(string connectionID)
        {
            Log("get client connection: " + connectionID);
            lock (ClientConnectionsLock)
            {
                // Scans every user's connections for the ID, because the user is not given; if two
                // users hold the same ID, the first user in enumeration order wins.
                var connections = ClientConnections.Values.FirstOrDefault(cc => cc.Keys.FirstOrDefault(con => con == connectionID) != null);
                if (connections != null)
                    return connections[connectionID];
            }
            return null;

        }

        public static ClientConnection GetClientConnectionFromCurrentThread()
        {
            var threadID = AppDomain.GetCurrentThreadId();
            Log("get client connection from thread: " + threadID);
            // Finds the first user with any connection registered on this thread. That user's
            // last connection in enumeration order whose ThreadID matched is then returned.
            lock (ClientConnectionsLock)
            {
                var connections = ClientConnections.Values.FirstOrDefault(cc => cc.Values.FirstOrDefault(con => con.ThreadID == threadID) != null);
                if (connections != null)
                    return connections.Values.LastOrDefault(con => con.ThreadID == threadID);
            }
            return null;

        }

        public static void AddClientConnection(string connectionID, ClientConnection con)
        {
            // Registration stamps the time and, below, the calling thread's ID; that thread ID
            // later decides which connection GetClientConnectionFromCurrentThread returns.
            con.DateInitialized = DateTime.Now;
            var threadID = AppDomain.GetCurrentThreadId();
            Log("add client connection: " + con.UserID + " c: " + connectionID + " thread: " + threadID);
            lock (ClientConnectionsLock)
            {
                //lets see if it already exists
                Dictionary<string, ClientConnection> conns;
                // UserID is the dictionary key, so a null UserID makes Dictionary throw
                // ArgumentNullException.
                if (!ClientConnections.ContainsKey(con.UserID))
                {
                    conns = new Dictionary<string, ClientConnection>();
                    ClientConnections.Add(con.UserID, conns);//first time connection
                }
                else
                    conns = ClientConnections[con.UserID];//subsequent connections

                con.ThreadID = threadID;
                if (!conns.ContainsKey(connectionID))
                    conns.Add(connectionID, con);
                else
                {
                    var exCon = conns[connectionID];
                    if (exCon.WorkQueuesEstimates.Count > 0)//keep work queues even if the user reconnects or reloads
                        con.WorkQueuesEstimates = exCon.WorkQueuesEstimates;
                    // The new object replaces the old one, so WorkQueuesConnection and Callbacks
                    // come from the new object, and ThreadID is set to the current thread.
                    conns[connectionID] = con;
                }
            }
        }

        public static void RemoveClientConnection(string connectionID)
        {
            lock (ClientConnectionsLock)
            {
                // Same scan across users as GetClientConnection(connectionID); an unknown ID is
                // silently ignored.
                var conns = ClientConnections.Values.FirstOrDefault(cc => cc.Keys.FirstOrDefault(con => con == connectionID) != null);
                if (conns != null)
                {
                    var con = conns[connectionID];
                    var list = ClientConnections[con.UserID];
                    list.Remove(connectionID);
                    Log("remove client con: " + connectionID);
                    // Dropping a user whose last connection is gone keeps the rule that no user
                    // entry is empty.
                    if (list.Count == 0)
                    {
                        Log("remove client complete: " + con.UserID);
                        ClientConnections.Remove(con.UserID);
                    }

                }
            }
        }

        /// <summary>
        /// Logs the text as an event, which happens only in web mode, then sends it as SHOW_INFO
        /// wrapped as serverMessage to the current thread's connection.
        /// </summary>
        public static void SendInfoToClient(string info)
        {
            Logger.LogEventToAzure(info);

            var obj = new { serverMessage = info };
            SendDataToClient("SHOW_INFO", obj);
        }
        public static void Log(string log)
        {
            var threadID = AppDomain.GetCurrentThreadId();
            // The line written starts with the date and short time, immediately followed by this
            // text, which repeats the short time and adds the seconds and milliseconds.
            var logmsg = DateTime.Now.ToShortTimeString() + ":" + DateTime.Now.Second.ToString() + ":" + DateTime.Now.Millisecond.ToString() + " LOG THREAD " + threadID + " : " + log;
            if (LogToFile != null)
                LogToFile(DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString() + logmsg);
        }

        public static void SendDataToClient(string type, object obj)
        {
            var con = GetClientConnectionFromCurrentThread();
            Log(type + " " + obj.ToString());
            // When no connection is registered on this thread, the message is only logged and
            // never delivered.
            if(con == null)
            {
                Log("SendInfoToClient connection is null");
                return;
            }
            // Only type and payload are set, so error stays false and meta stays null.
            var action = new ClientAction { type = type, payload = obj };
            con.Callbacks.dispatchToCaller(action);
        }
    }

    public class WorkQueue
    {
        BlockingCollection<WorkTask> _workQueue;

        /// <summary>
        /// The default store is a FIFO ConcurrentQueue; the other constructor accepts any
        /// IProducerConsumerCollection, such as a stack for LIFO order.
        /// </summary>
        public WorkQueue() : this(new ConcurrentQueue<WorkTask>())
        {
        }

        public WorkQueue(IProducerConsumerCollection<WorkTask> workTaskCollection)
        {
            // No capacity bound is given, so AddTask never blocks waiting for space.
            _workQueue = new BlockingCollection<WorkTask>(workTaskCollection);
        }

        public void AddTask(WorkTask workTask)
        {
            _workQueue.Add(workTask);
        }

        public void AllItemsAdded()
        {
            // After this, AddTask throws InvalidOperationException, and Take fails once the
            // remaining items are drained.
            _workQueue.CompleteAdding();
        }

        

        public  WorkTask GetResultFromWorkQueue()
        {
            try
            {
                // Blocks until a task is available or the collection is completed and empty.
                var task = _workQueue.Take();
                if (task != null)
                {
                    string act = "no action";
                    // Action is dynamic, so ToObject is bound at run time; a binding failure
                    // throws an exception that is not the InvalidOperationException caught below.
                    if (task.Action != null)
                        act = task.Action.ToObject<ClientAction>().type;
                    else
                        act = "invoker: " + task.Invoker;
                    var id = task.ConnectionId;
                    // A task with no connection ID is logged by its Guid with a "d: " prefix.
                    if (id == null)
                        id = "d: " + task.ID.ToString();

                    ClientConnection.Log(string.Format("WORK_TASK START " + id + " " + act));
                }
                else
                   ClientConnection.Log(System.Threading.Thread.CurrentThread.ManagedThreadId.ToString());

                return task;
            }
            catch (InvalidOperationException e)
            {
                ClientConnection.Log(string.Format("Work queue on thread {0} has been closed. {1}", System.Threading.Thread.CurrentThread.ManagedThreadId, e.Message));
                // Invalid to call take after CompleteAdding has been called and queue is empty.
                return null;
            }
        }
    }

    public class WorkTask
    {
        public WorkTask()
        {
        }

        /// <summary>
        /// Only the ID, result, invoker and insertion time are set; Abort, the callbacks, Action
        /// and ConnectionId keep their defaults.
        /// </summary>
        public WorkTask(Guid id, object _result, string invoker, DateTime insertedUtc)
        {
            this.ID = id;
            this.Result = _result;
            this.InsertedUtc = insertedUtc;
            this.Invoker = invoker;
        }

        public Guid ID { get; set; }
        public object Result { get; set; }
        public string Invoker { get; set; }
        public DateTime InsertedUtc { get; set; }
        public bool Abort { get; set; }
        public ClientsCallbacks CallBacks { get; set; }

        /// <summary>
        /// Read by GetResultFromWorkQueue only to log the action's type when a task starts.
        /// </summary>
        public dynamic Action { get; set; }

        public ClientsCallbacks Dispatcher { get; set; }
        public string ConnectionId { get; set; }
    }

    public class FormDialogResult
    {
        public Guid DialogID { get; set; }
        public dynamic WebData { get; set; }

        public string Invoker { get; set; }
        public string FormName { get; set; }
        public bool Abort { get; set; }
    }
    public class WebDialogResult
    {
        /// <summary>
        /// Values are numbered from 0, so a default ActionTaken is close.
        /// </summary>
        public enum ActionTaken { close, ok, cancel, yes, no }
        public Guid DialogID { get; set; }
        public ActionTaken Action { get; set; }




    }

    public class WebStatics
    {
        /// <summary>
        /// Maps the listed sheet names to short codes, for example "Minutes_Bottom" gives "MB"; any
        /// other name, including null, falls to the default and gives an empty string.
        /// </summary>
        public static string ShortenSheetName(string sheetName)
        {
            switch (sheetName)
            {
                case "condensed_boq":
                    return "A";
                case "wbViewBoQ":
                    return "B";
                case "Boq":
                    return "C";
                case "Minutes":
                    return "M";
                case "Nomen":
                    return "N";
                case "Minutes_Bottom":
                    return "MB";
                case "Nomen_Bottom":
                    return "NB";
                case "C_Bottom":
                    return "CB";
                case "P_Bottom":
                    return "P2";
                default:
                    return "";
            }



        }
    }

    /// <summary>
    /// The message shape passed to dispatchToCaller; type names the action and payload carries its
    /// data.
    /// </summary>
    public struct ClientAction
    {
        public string type;
        public dynamic payload;
        public bool error;
        public dynamic meta;
    }
}
