/*
 * Marks a method as the handler for one action type string, optionally naming its payload Type,
 * which defaults to null.
 */
using System;

namespace Dispatcher
{
    [AttributeUsage(AttributeTargets.Method, Inherited = true, AllowMultiple = false)]
    public class ActionHandlerAttribute : Attribute
    {
        public string type { get; }

        public Type payload { get; }

        public ActionHandlerAttribute(string type, Type payload = null)
        {
            this.type = type;
            this.payload = payload;
        }
    }
}
