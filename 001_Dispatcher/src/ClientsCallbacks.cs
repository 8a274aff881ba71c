/*
 * Wraps three send callbacks (all clients, a user, the caller) so each dispatch is logged first
 * and then sent under the method name "dispatch". Also offers a helper testing whether a dynamic
 * object has a named member.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;

namespace Dispatcher
{
    public class ClientsCallbacks
    {
        public Action<ClientAction> dispatchToAll { get; private set; }
        public Action<ClientAction> dispatchToUser { get; private set; }
        public Action<ClientAction> dispatchToCaller { get; private set; }

        /// <summary>
        /// This constructor leaves all three delegates null, so invoking them throws a
        /// NullReferenceException.
        /// </summary>
        public ClientsCallbacks()
        {
        }

        public ClientsCallbacks(Action<string, ClientAction> all, Action<string, ClientAction> user, Action<string, ClientAction> caller)
        {
            var logMessage = new Action<ClientAction>(action =>
            {
                var type = action.type;

                // Payload text follows a space, e.g. type "add" with payload 5 logs "add 5".
                if(action.payload != null)
                {
                    type += " " + action.payload.ToString();
                }
                Logger.LogEventToAzure(type, null, null);

            });
            dispatchToAll = action =>
            {
                // Logging runs before sending, so a send that throws still leaves a log entry.
                logMessage(action);
                all("dispatch", action);
            };
            dispatchToUser = action =>
            {
                logMessage(action);
                user("dispatch", action);
            };
            dispatchToCaller = action =>
            {
                logMessage(action);
                caller("dispatch", action);
            };
        }

        public static bool IsPropertyExist(dynamic settings, string name)
        {
            if (settings == null)
                return false;

            // ExpandoObject members live in its dictionary rather than as reflected properties, so
            // they are checked by key.
            if (settings is ExpandoObject)
                return ((IDictionary<String, object>)settings).ContainsKey(name);

            return settings.GetType().GetProperty(name) != null;
        }

    }
}
