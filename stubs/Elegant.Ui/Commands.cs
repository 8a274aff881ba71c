// Stand-in for the Elegant.Ui ribbon library: commands, the command manager and their event data.
using System;
using System.Collections.Generic;

namespace Elegant.Ui
{
    public delegate void CommandExecutedEventHandler(object sender, CommandExecutedEventArgs e);
    public delegate void CommandDataEventHandler(object sender, CommandDataEventArgs e);

    /// <summary>A named action. Controls bound to it execute it when clicked; its Enabled and
    /// Data are shown by the bound controls.</summary>
    public class Command
    {
        private bool _enabled = true;
        private object _data;

        public Command(string name)
        {
            Name = name ?? "";
            CommandManager.Register(this);
        }

        public string Name { get; private set; }

        public event CommandExecutedEventHandler Executed;
        public event CommandDataEventHandler DataChanged;
        public event EventHandler EnabledChanged;

        public bool Enabled
        {
            get { return _enabled; }
            set
            {
                if (_enabled == value) return;
                _enabled = value;
                CommandManager.OnCommandEnabledChanged(this);
                EnabledChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>The state of the command: pressed state of toggles, chosen item, colour...</summary>
        public object Data
        {
            get { return _data; }
            set { SetData(value, null); }
        }

        /// <summary>Changes Data on behalf of the control that invoked the change.</summary>
        public void SetData(object value, object invoker)
        {
            if (Equals(_data, value)) return;
            object old = _data;
            _data = value;
            CommandManager.OnCommandDataChanged(this);
            var args = new CommandDataEventArgs(this, old, invoker);
            DataChanged?.Invoke(this, args);
            CommandManager.RaiseCommandDataChanged(this, args);
        }

        /// <summary>Gives a command without Data its first value, telling no one (no change to report).</summary>
        internal void InitializeData(object value)
        {
            if (_data == null) _data = value;
        }

        public void Execute() { Execute(null, null); }

        public void Execute(object invoker) { Execute(invoker, null); }

        public void Execute(object invoker, object argument)
        {
            var args = new CommandExecutedEventArgs(this, invoker, argument);
            Executed?.Invoke(this, args);
        }

        public override string ToString() { return Name; }
    }

    public class CommandEventArgs : EventArgs
    {
        public CommandEventArgs(Command command, object invoker)
        {
            Command = command;
            Invoker = invoker;
        }

        public Command Command { get; private set; }

        /// <summary>The control that caused the event, or null when code did.</summary>
        public object Invoker { get; private set; }
    }

    public class CommandExecutedEventArgs : CommandEventArgs
    {
        public CommandExecutedEventArgs(Command command, object invoker, object argument) : base(command, invoker)
        {
            Argument = argument;
        }

        /// <summary>The value handed to Command.Execute by code (a file name, an array...).</summary>
        public object Argument { get; private set; }
    }

    public class CommandDataEventArgs : CommandEventArgs
    {
        public CommandDataEventArgs(Command command, object oldData, object invoker) : base(command, invoker)
        {
            OldData = oldData;
        }

        public object OldData { get; private set; }
    }

    /// <summary>Keeps every command by name and every control bound to a command.</summary>
    public class CommandManager
    {
        private static readonly Dictionary<string, Command> Commands = new Dictionary<string, Command>(StringComparer.Ordinal);
        private static readonly List<WeakReference> BoundControls = new List<WeakReference>();
        private static readonly object Sync = new object();

        public static event CommandDataEventHandler CommandDataChanged;

        internal static void Register(Command command)
        {
            lock (Sync) Commands[command.Name] = command;
        }

        /// <summary>The command registered under this name, created when none is.</summary>
        internal static Command GetCommand(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            lock (Sync)
            {
                Command found;
                if (Commands.TryGetValue(name, out found)) return found;
            }
            return new Command(name);
        }

        /// <summary>The command registered under this name, or null.</summary>
        public static Command FindCommand(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            lock (Sync)
            {
                Command found;
                return Commands.TryGetValue(name, out found) ? found : null;
            }
        }

        internal static void Bind(Control control)
        {
            lock (Sync)
            {
                foreach (var reference in BoundControls)
                    if (ReferenceEquals(reference.Target, control)) return;
                BoundControls.Add(new WeakReference(control));
            }
        }

        private static List<Control> ControlsOf(Command command)
        {
            var result = new List<Control>();
            lock (Sync)
            {
                BoundControls.RemoveAll(r => !r.IsAlive);
                foreach (var reference in BoundControls)
                {
                    var control = reference.Target as Control;
                    if (control != null && !control.IsDisposed && ReferenceEquals(control.BoundCommand, command)) result.Add(control);
                }
            }
            return result;
        }

        internal static void OnCommandEnabledChanged(Command command)
        {
            foreach (var control in ControlsOf(command)) control.OnCommandEnabledChanged();
        }

        internal static void OnCommandDataChanged(Command command)
        {
            foreach (var control in ControlsOf(command)) control.OnCommandDataChanged();
        }

        internal static void RaiseCommandDataChanged(Command command, CommandDataEventArgs e)
        {
            CommandDataChanged?.Invoke(command, e);
        }
    }
}
