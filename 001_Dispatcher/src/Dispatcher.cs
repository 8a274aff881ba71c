/*
 * Routes client actions to handler delegates that are built by reflection from the API object's
 * methods marked with ActionHandlerAttribute. Each action carries a type and a payload, which are
 * converted through dynamic ToObject calls. OPEN_ESTIMATE creates a WorkQueue for each estimate
 * name, served by its own STA thread, and maps the sending connection to that estimate. Later
 * actions from a mapped connection are queued to that estimate's thread, so they run there in
 * arrival order. Actions from unmapped connections mostly run straight away on the caller's
 * thread. The wqs dictionary also serves as the lock for both shared dictionaries, which the
 * dispatching threads and the queue threads all touch.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Security.Claims;
using System.Security.Principal;
using System.Threading;
using System.Threading.Tasks;

namespace Dispatcher
{
    public class Dispatcher
    {
        /// <summary>
        /// Read only by handlers guarded with AuthorizeClaimsAttribute, where it is cast to
        /// ClaimsIdentity, so those handlers need a claims-based identity.
        /// </summary>
        private IIdentity Identity;
        public Object API;

        /// <summary>
        /// Arguments handed from Dispatch to a registered handler delegate; connectionId is the
        /// empty string when not given.
        /// </summary>
        private struct HandlerParams
        {
            public readonly object payload;
            public readonly ClientsCallbacks callbacks;
            public readonly String connectionId;

            public HandlerParams(object payload, ClientsCallbacks callbacks, String connectionId = "")
            {
                this.payload = payload;
                this.callbacks = callbacks;
                this.connectionId = connectionId;
            }
        }



        /// <summary>
        /// Keyed by estimate name, and each queue is drained by exactly one STA thread started in
        /// Dispatch. An entry is removed only when that thread processes CLOSE_ESTIMATE.
        /// </summary>
        Dictionary<string, WorkQueue> wqs = new Dictionary<string, WorkQueue>();
        /// <summary>
        /// Maps a connection id to an estimate name and decides which queue receives that
        /// connection's later actions. It is set before an OPEN_ESTIMATE handler runs and undone
        /// unless the handler returns true.
        /// </summary>
        Dictionary<string, string> connectionToEstimate = new Dictionary<string, string>();
        /// <summary>
        /// Maps an action type to its invoker, with one handler per type.
        /// </summary>
        Dictionary<String, Func<HandlerParams, Object>> _handlers = new Dictionary<String, Func<HandlerParams, Object>>();

        /// <summary>
        /// GetMethods yields public methods, inherited ones included. Attributes are matched by
        /// exact type, so subclasses of these attributes are not recognised, and if one appears
        /// twice the last wins. Methods without ActionHandlerAttribute still reach RegisterMethod,
        /// which ignores them.
        /// </summary>
        public Dispatcher(IIdentity identity, Object api) {
            API = api;
            Identity = identity;
            foreach (var method in api.GetType().GetMethods())
            {
                List<Attribute> atts = method.GetCustomAttributes().ToList();
                ActionHandlerAttribute handlerAttribute = null;
                AuthorizeClaimsAttribute claimsAttribute = null;
                if (atts.Count > 0)
                {
                    foreach (Attribute a in atts)
                    {
                        if (a.GetType() == typeof(ActionHandlerAttribute))
                        {
                            handlerAttribute = (ActionHandlerAttribute)a;
                        }
                        if (a.GetType() == typeof(AuthorizeClaimsAttribute))
                        {
                            claimsAttribute = (AuthorizeClaimsAttribute)a;
                        }
                    }
                }
                RegisterMethod(handlerAttribute, claimsAttribute, method, api);
            }
        }

        /// <summary>
        /// The payload type comes from att.payload, or else from the method's last parameter unless
        /// that one is the callbacks (matched by type name) or is named connectionId. Example:
        /// Foo(ClientsCallbacks cb, string connectionId, OpenArgs args) gives OpenArgs.
        /// </summary>
        public void RegisterMethod(ActionHandlerAttribute att, AuthorizeClaimsAttribute attClaims,
            MethodInfo method, Object api) {
            if (att != null) {
                string type = att.type;
                ParameterInfo[] pms = method.GetParameters();
                var payloadType = att.payload;
                if (payloadType == null)
                {
                    ParameterInfo p = pms.LastOrDefault();
                    if (p != null && p.ParameterType.Name != "ClientsCallbacks" && p.Name != "connectionId") {
                        payloadType = p.ParameterType;
                    }

                }
                // Removing first lets a later registration replace an earlier one instead of
                // making Add throw on a duplicate type.
                Unregister(type);
                _handlers.Add(type, (handlerParams)=>{
                    bool pass = true;

                    // Passes only if the identity holds some claim of type "scope" whose value is
                    // in lstClaims. On failure the delegate returns null without invoking the
                    // method.
                    if (attClaims != null) {
                        pass = false;
                        ClaimsIdentity iden = (ClaimsIdentity)Identity;
                        foreach (string scope in attClaims.lstClaims)
                        {
                            Claim claim = iden.FindFirst(cl => (cl.Type == "scope" && attClaims.lstClaims.Contains(cl.Value)));
                            if (claim != null)
                            {
                                pass = true;
                                break;
                            }
                        }
                    }
                    if (pass)
                    {
                        dynamic payload = handlerParams.payload;
                        var callbacks = handlerParams.callbacks;

                        // A null payload or an unknown payload type leaves arg null, so no payload
                        // argument is added below.
                        var arg = payload != null && (payloadType != null) ? payload.ToObject(payloadType) : null;
                        // Arguments are collected as callbacks, connectionId, payload, so handler
                        // methods must declare their parameters in that order to bind.
                        List<object> oparams = new List<object>();
                        // Callbacks are passed only when dispatchToAll is set and the method
                        // declares a ClientsCallbacks parameter.
                        if (callbacks.dispatchToAll != null)
                        {
                            if (pms.FirstOrDefault(pm => (pm.ParameterType.Name == "ClientsCallbacks")) != null)
                            {
                                oparams.Add(callbacks);
                            }
                        }
                        if (pms.FirstOrDefault(pm => (pm.Name == "connectionId")) != null)
                        {
                            oparams.Add(handlerParams.connectionId);
                        }

                        if (arg != null)
                        {
                            oparams.Add(arg);
                        }

                        // Pads exactly one null, typically for an absent payload. A method left
                        // with two unfilled parameters makes Invoke throw
                        // TargetParameterCountException.
                        if (method.GetParameters().Count() > oparams.Count)
                        {
                            oparams.Add(null);
                        }
                        // The method's return value becomes the delegate's result, which the queue
                        // thread inspects for OPEN_ESTIMATE.
                        return method.Invoke(api, oparams.ToArray());
                    }
                    return null;
                });
            }
        }
        /// <summary>
        /// Runs func on a new single-threaded-apartment thread and returns a task that completes
        /// when func returns, or faults with its exception.
        /// </summary>
        static public Task StartSTATask(Action func)
        {
            var tcs = new TaskCompletionSource<object>();
            var thread = new Thread(() =>
            {
                try
                {
                    func();
                    tcs.SetResult(null);
                }
                catch (Exception e)
                {
                    tcs.SetException(e);
                }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            return tcs.Task;
        }
        public void Dispatch(Object action, ClientsCallbacks dispatcher, string connectionId) {
            // Only the type is read from the converted ClientAction; the raw action is what gets
            // queued and passed on.
            var ac = (ClientAction)((dynamic)action).ToObject<ClientAction>();
            switch (ac.type)
            {
                // Runs at once on the calling thread, bypassing the queues, so it can proceed
                // while the estimate's thread is busy.
                case "CALLBACK_DIALOG":
                    {
                        ClientConnection.Log("Dispatch CALLBACK_DIALOG " + ac.type + " to " + connectionId);
                        Func<HandlerParams, Object> callback;
                        if (_handlers.TryGetValue(ac.type, out callback))
                        {
                            callback(new HandlerParams(((dynamic)action).payload, dispatcher, connectionId));
                        }
                    }
                    break;
                // Under the lock, a new estimate name gets a queue and a thread, and then the
                // action is queued. Example: two connections opening "A" share one queue and one
                // thread, and their tasks run in order.
                case "OPEN_ESTIMATE":
                    lock (wqs)
                    {
                        var payload = ac.payload;
                        // The name is the Value of the payload's estimateName member and is the
                        // key into wqs.
                        var estName = ((dynamic)payload).estimateName.Value;
                        if (!wqs.ContainsKey(estName))
                        {
                            var queue = new WorkQueue();
                            wqs.Add(estName, queue);
                            StartSTATask(() => {
                                WorkTask task = new WorkTask();
                                // The loop ends only when a task's Abort flag is set, which
                                // happens when this thread processes CLOSE_ESTIMATE.
                                while (!task.Abort)
                                {
                                    try
                                    {
                                        task = queue.GetResultFromWorkQueue();

                                        if (!task.Abort)
                                        {
                                            ClientAction act = (ClientAction)((dynamic)task.Action).ToObject<ClientAction>();
                                            try
                                            {
                                                ClientConnection.Log((string)("Dispatch IN " + estName + " " + act.type + " to " + task.ConnectionId));
                                            }
                                            catch (Exception)
                                            {
                                            }
                                            // Mapping changes and closing below happen only when a
                                            // handler is registered for the task's type.
                                            if (_handlers.TryGetValue(act.type, out var callback2))
                                            {
                                                // The connection is mapped, or repointed from
                                                // another estimate, before its handler runs, so
                                                // actions it sends meanwhile are queued here.
                                                if (act.type == "OPEN_ESTIMATE")
                                                lock (wqs)
                                                {
                                                    if (!connectionToEstimate.ContainsKey(task.ConnectionId))
                                                    {
                                                        connectionToEstimate.Add(task.ConnectionId, estName);
                                                    }
                                                    else
                                                    {
                                                        connectionToEstimate[task.ConnectionId] = estName;
                                                    }
                                                }
                                                // Records this thread's id on the connection before
                                                // its handler runs on this thread.
                                                ClientConnection.GetClientConnection(task.ConnectionId).ThreadID = AppDomain.GetCurrentThreadId();
                                                object cb = callback2(new HandlerParams(((dynamic)task.Action).payload, task.Dispatcher, task.ConnectionId));
                                                lock (wqs)
                                                switch (act.type)
                                                {
                                                    case "OPEN_ESTIMATE":
                                                        {
                                                            // The mapping is kept only when the handler returns
                                                            // the boolean true; null, false or a non-bool result
                                                            // removes it.
                                                            if (cb != null)
                                                            {
                                                                if ((typeof(bool) == cb.GetType() && Convert.ToBoolean(cb)))
                                                                {

                                                                }
                                                                else
                                                                {
                                                                    connectionToEstimate.Remove(task.ConnectionId);
                                                                }
                                                            }
                                                            else
                                                            {
                                                                connectionToEstimate.Remove(task.ConnectionId);
                                                            }
                                                        }
                                                        break;
                                                    // Ends the loop after this task and drops the queue,
                                                    // so a later OPEN_ESTIMATE for the same name starts
                                                    // a fresh thread.
                                                    case "CLOSE_ESTIMATE":
                                                        task.Abort = true;
                                                        wqs.Remove(estName);
                                                        break;
                                                    // Drops the connection's mapping after its handler
                                                    // has run on this thread.
                                                    case "REMOVE_CONNECTION":
                                                        {
                                                            if (connectionToEstimate.ContainsKey(task.ConnectionId))
                                                            {
                                                                connectionToEstimate.Remove(task.ConnectionId);
                                                            }
                                                        }
                                                        break;
                                                }
                                            }
                                        }
                                    }
                                    catch (Exception)
                                    {

                                    }
                                }
                                // Logged once the loop ends, with the connection of the last task
                                // taken.
                                ClientConnection.Log("ABORTED " + estName + " " + task.ConnectionId);
                            });
                        }
                        // Reached for every OPEN_ESTIMATE, whether the queue is new or already
                        // exists.
                        WorkTask work = new WorkTask();
                        work.Action = action;
                        work.Dispatcher = dispatcher;
                        work.ConnectionId = connectionId;
                        ClientConnection.Log("Dispatch Before " + ac.type + " to " + connectionId);
                        wqs[estName].AddTask(work);
                    }
                    break;
                default:
                    bool noThread = false;
                    lock (wqs)
                    {
                        // A mapped connection's action runs on its estimate's thread.
                        if (connectionToEstimate.ContainsKey(connectionId))
                        {
                            ClientConnection.Log("Dispatch Before with " + ac.type + " to " + connectionId +" "+ connectionToEstimate.Count.ToString());
                            WorkTask work = new WorkTask();
                            work.Action = action;
                            work.Dispatcher = dispatcher;
                            work.ConnectionId = connectionId;
                            wqs[connectionToEstimate[connectionId]].AddTask(work);
                        }
                        else
                        {
                            // A CLOSE_ESTIMATE from an unmapped connection is queued to the single
                            // open estimate when exactly one queue exists. Otherwise it is dropped
                            // without running any handler.
                            if (ac.type == "CLOSE_ESTIMATE")
                            {
                                if (wqs.Count > 1 || wqs.Count != 1)
                                {

                                }
                                else
                                {
                                    ClientConnection.Log("Dispatch Before close " + ac.type + " to " + connectionId +" "+ connectionToEstimate.Count.ToString());
                                    WorkTask work = new WorkTask();
                                    work.Action = action;
                                    work.Dispatcher = dispatcher;
                                    var item = wqs.First();
                                    work.ConnectionId = connectionId;
                                    item.Value.AddTask(work);
                                }
                            }
                            else
                            {
                                // With exactly one mapped connection, other types except
                                // OPEN_ESTIMATE, GET_RECENT_DOCS and INIT_API are queued on its
                                // estimate under that connection's id, not the sender's. Example:
                                // X opened "A" and Y sends SAVE, so SAVE runs on A's thread as X.
                                if (connectionToEstimate.Count == 1 && ac.type != "OPEN_ESTIMATE" && ac.type != "GET_RECENT_DOCS" && ac.type != "INIT_API")
                                {
                                    KeyValuePair<string, string> pair = connectionToEstimate.ElementAt(0);
                                    var cId = pair.Key;
                                    var estimateName = pair.Value;
                                    WorkTask work = new WorkTask();
                                    work.Action = action;
                                    work.Dispatcher = dispatcher;
                                    work.ConnectionId = cId;
                                    wqs[estimateName].AddTask(work);
                                    // Leaves the switch with noThread still false, so the action
                                    // is not also run directly.
                                    break;
                                }
                                else
                                {
                                    ClientConnection.Log("Dispatch Before NOTHREAD " + ac.type + " to " + connectionId +" "+ connectionToEstimate.Count.ToString());
                                    // Everything else runs directly on this thread.
                                    noThread = true;
                                }
                            }
                        }
                    }
                    // The handler runs after the lock is released, as it may wait for the client.
                    if (noThread)
                    {
                        Func<HandlerParams, Object> callback;
                        // Types with no registered handler are ignored.
                        if (_handlers.TryGetValue(ac.type, out callback))
                        {
                            callback(new HandlerParams(((dynamic)action).payload, dispatcher, connectionId));
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Unregistering a type that has no handler does nothing.
        /// </summary>
        public void Unregister(String type)
        {
            if (_handlers.ContainsKey(type)) _handlers.Remove(type);
        }
    }
}
