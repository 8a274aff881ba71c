using System;
using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Runtime.Serialization.Formatters;
using System.Security.Principal;
using Veldevik.Scripter;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Contains methods for communication between the scripter debugger and a debugged script.
    /// </summary>
    public static class DebuggerCommunication
    {
        private const string DefaultIpcObjectUri = "ScriptDebuggerRemoteControl";
        private const string DefaultIpcPortName = "ScriptDebuggerIpcServer";
        private const string DefaultIpcClientChannel = "ClientChannel";
        private static IScriptRemoteControl scriptRemoteControl;

        /// <summary>
        /// Starts communication for <see cref="IScriptDebuggerRemoteControl"/>, for the caller side.
        /// </summary>
        /// <param name="ipcPortName">Specifies the name of the particular IPC channel to be used.</param>
        /// <param name="ipcObjectUri">Specifies the name of the particular object URI to be used.</param>
        /// <param name="ipcClientChannel">Specifies the name of the particular client channel to be used.</param>
        public static IScriptDebuggerRemoteControl StartClient(string ipcPortName = null, string ipcObjectUri = null,
            string ipcClientChannel = null)
        {
            IChannel channel;
            return StartClient(out channel, ipcPortName, ipcObjectUri, ipcClientChannel);
        }

        /// <summary>
        /// Starts communication for <see cref="IScriptDebuggerRemoteControl"/>, for the caller side.
        /// </summary>
        /// <param name="channel">Returns registered channel.</param>
        /// <param name="ipcPortName">Specifies the name of the particular IPC channel to be used.</param>
        /// <param name="ipcObjectUri">Specifies the name of the particular object URI to be used.</param>
        /// <param name="ipcClientChannel">Specifies the name of the particular client channel to be used.</param>
        public static IScriptDebuggerRemoteControl StartClient(out IChannel channel, string ipcPortName = null,
            string ipcObjectUri = null, string ipcClientChannel = null)
        {
            var properties = new Hashtable();
            properties["portName"] = ipcClientChannel ?? DefaultIpcClientChannel;
            properties["typeFilterLevel"] = TypeFilterLevel.Full;
            properties["authorizedGroup"] = WindowsIdentity.GetCurrent().Name;
            channel = new IpcChannel(properties, null, new BinaryServerFormatterSinkProvider
            {
                TypeFilterLevel = TypeFilterLevel.Full
            });
            ChannelServices.RegisterChannel(channel, false);
            return (IScriptDebuggerRemoteControl)Activator.GetObject(typeof(IScriptDebuggerRemoteControl),
                string.Format("ipc://{0}/{1}", ipcPortName ?? DefaultIpcPortName, ipcObjectUri ?? DefaultIpcObjectUri));
        }

        /// <summary>
        /// Starts communication for <see cref="IScriptDebuggerRemoteControl"/>, for the called side.
        /// </summary>
        /// <param name="scriptControl">An instance of <see cref="IScriptRemoteControl"/>.</param>
        /// <param name="ipcPortName">Specifies the name of the particular IPC channel to be used.</param>
        /// <param name="ipcObjectUri">Specifies the name of the particular object URI to be used.</param>
        public static IChannel StartServer(IScriptRemoteControl scriptControl, string ipcPortName = null,
            string ipcObjectUri = null)
        {
            scriptRemoteControl = scriptControl;
            var chanel = new IpcChannel(new Hashtable
            {
                ["portName"] = ipcPortName ?? DefaultIpcPortName,
                ["typeFilterLevel"] = TypeFilterLevel.Full,
                ["authorizedGroup"] = WindowsIdentity.GetCurrent().Name
            }, null, new BinaryServerFormatterSinkProvider
            {
                TypeFilterLevel = TypeFilterLevel.Full
            });
            ChannelServices.RegisterChannel(chanel, false);
            RemotingConfiguration.RegisterWellKnownServiceType(typeof(ScriptDebuggerRemoteControl),
                ipcObjectUri ?? DefaultIpcObjectUri, WellKnownObjectMode.Singleton);
            return chanel;
        }

        /// <summary>
        /// Unregisters the channel for the caller side.
        /// </summary>
        /// <param name="channel">A channel.</param>
        public static void StopClient(IChannel channel)
        {
            ChannelServices.UnregisterChannel(channel);
        }

        /// <summary>
        /// Unregisters the channel for the called side.
        /// </summary>
        /// <param name="channel">A channel.</param>
        public static void StopServer(IChannel channel)
        {
            ChannelServices.UnregisterChannel(channel);
        }

        public class ScriptDebuggerRemoteControl : MarshalByRefObject, IScriptDebuggerRemoteControl
        {
            public void CompileScript(ScriptCompiledDelegate onScriptCompiled)
            {
                scriptRemoteControl.CompileScript(onScriptCompiled);
            }

            public bool IsScriptRunning()
            {
                return scriptRemoteControl.IsScriptRunning();
            }

            public void StartScript(ScriptFinishedDelegate onScriptFinished)
            {
                scriptRemoteControl.StartScript(onScriptFinished);
            }

            public void StopScript()
            {
                scriptRemoteControl.StopScript();
            }
        }

        public class ScriptDebuggerRemoteControlCompileCallbackSink : MarshalByRefObject
        {
            private readonly ScriptCompiledDelegate onScriptCompiled;

            public ScriptDebuggerRemoteControlCompileCallbackSink(ScriptCompiledDelegate onScriptCompiled)
            {
                this.onScriptCompiled = onScriptCompiled;
            }

            public void OnScriptCompiled(ScriptCompilationResult result)
            {
                if (onScriptCompiled != null)
                {
                    onScriptCompiled(result);
                }
            }
        }

        public class ScriptDebuggerRemoteControlStartCallbackSink : MarshalByRefObject
        {
            private readonly ScriptFinishedDelegate onScriptFinished;

            public ScriptDebuggerRemoteControlStartCallbackSink(ScriptFinishedDelegate onScriptFinished)
            {
                this.onScriptFinished = onScriptFinished;
            }

            public void OnScriptFinished()
            {
                if (onScriptFinished != null)
                {
                    onScriptFinished();
                }
            }
        }
    }
}
