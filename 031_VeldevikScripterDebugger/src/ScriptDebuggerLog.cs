/*
 * Declares an internal logging type whose Log method takes a message.
 */
namespace Veldevik.Scripter.Debugger
{
    internal class ScriptDebuggerLog
    {
        public void Log(string message)
        {
        }
    }
}
