using System;
using System.Collections;
using System.Diagnostics;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Runtime.Serialization.Formatters;
using System.Security.Principal;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// The debugger's session object: what the process that runs the scripts calls, directly or
    /// by remoting.
    /// </summary>
    internal sealed class DebuggerSessionSink : MarshalByRefObject, IScriptDebuggerSession
    {
        private readonly ScriptDebugger debugger;

        public DebuggerSessionSink(ScriptDebugger debugger)
        {
            this.debugger = debugger;
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }

        public void OnStopped(ThreadSnapshot thread, int reason, string exceptionType, string exceptionMessage)
        {
            debugger.OnDebuggeeStopped(thread, (ExecutionStopReason)reason, exceptionType, exceptionMessage);
        }

        public void Connect(IScriptDebuggeeAgent agent)
        {
            debugger.OnDebuggeeConnected(agent);
        }
    }

    /// <summary>
    /// Debugging scripts of another process over .NET Remoting IPC: the debugger publishes its
    /// session under a port named after the process it attaches to; when that process starts a
    /// script compiled for debugging, it finds the session and hands it its agent.
    /// </summary>
    internal static class RemoteDebugging
    {
        private const string SessionObjectUri = "ScriptDebuggerSession";
        private static readonly object connectLock = new object();
        private static IChannel debuggeeChannel;
        private static DateTime lastAttempt = DateTime.MinValue;

        private static string SessionPortName(int processId)
        {
            return "VeldevikScriptDebugger_" + processId;
        }

        /// <summary>
        /// Publishes the session for the scripts of a process (debugger side).
        /// </summary>
        public static IChannel StartSessionServer(int processId, DebuggerSessionSink sink)
        {
            var channel = CreateChannel("VeldevikScriptDebugger_" + processId + "_" + Process.GetCurrentProcess().Id, SessionPortName(processId));
            ChannelServices.RegisterChannel(channel, false);
            RemotingServices.Marshal(sink, SessionObjectUri);
            return channel;
        }

        public static void StopSessionServer(IChannel channel, DebuggerSessionSink sink)
        {
            try
            {
                RemotingServices.Disconnect(sink);
            }
            catch (Exception)
            {
            }
            try
            {
                ChannelServices.UnregisterChannel(channel);
            }
            catch (RemotingException)
            {
            }
        }

        /// <summary>
        /// Looks for a debugger's session published for this process (script side) and, when one
        /// is found, hands it an agent; tried at most once a second.
        /// </summary>
        public static void TryConnect()
        {
            lock (connectLock)
            {
                if (ScriptDebuggee.Controller != null || (DateTime.UtcNow - lastAttempt).TotalSeconds < 1)
                    return;
                lastAttempt = DateTime.UtcNow;
                try
                {
                    var processId = Process.GetCurrentProcess().Id;
                    if (debuggeeChannel == null)
                    {
                        var channel = CreateChannel("VeldevikScriptDebuggee_" + processId, "VeldevikScriptDebuggee_" + processId);
                        ChannelServices.RegisterChannel(channel, false);
                        debuggeeChannel = channel;
                    }
                    var session = (IScriptDebuggerSession)Activator.GetObject(typeof(IScriptDebuggerSession),
                        string.Format("ipc://{0}/{1}", SessionPortName(processId), SessionObjectUri));
                    var agent = new DebuggeeAgent(session);
                    session.Connect(agent);
                    ScriptDebuggee.Controller = agent.Controller;
                }
                catch (Exception)
                {
                    // No debugger waits for this process.
                }
            }
        }

        private static IpcChannel CreateChannel(string name, string portName)
        {
            var properties = new Hashtable
            {
                ["name"] = name,
                ["portName"] = portName,
                ["typeFilterLevel"] = TypeFilterLevel.Full,
                ["authorizedGroup"] = WindowsIdentity.GetCurrent().Name,
            };
            return new IpcChannel(properties, new BinaryClientFormatterSinkProvider(),
                new BinaryServerFormatterSinkProvider { TypeFilterLevel = TypeFilterLevel.Full });
        }
    }
}
