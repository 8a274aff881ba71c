/*
 * Resolves each type name a serialized stream asks for. Names of this control's own assembly, or
 * of the older KS.Gantt assembly, are rewritten to the current namespace and assembly and looked
 * up there first. Otherwise Type.GetType is tried with the full assembly name, then the short
 * name, then no assembly name. Every type found must pass IsAllowed, which accepts only listed
 * types, primitives, arrays of allowed elements and listed generic definitions whose arguments are
 * all allowed; anything else throws a SerializationException.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Reflection;
using System.Runtime.Serialization;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Lets saved charts load after the control's assembly version changed: types of the
    /// control's own assembly (also when saved under an older assembly name) are taken from the
    /// loaded assembly; other types are resolved as written. Only the types SerializeData writes
    /// are let through; any other type throws a SerializationException.
    /// </summary>
    public sealed class VersionIndependentDeserializationBinder : SerializationBinder
    {
        /// <summary>
        /// The assembly loaded right now, whatever version it has, so saved type names bind to it.
        /// </summary>
        private static readonly Assembly OwnAssembly = typeof(Gantt).Assembly;

        /// <summary>
        /// Generic entries such as List&lt;&gt; are open definitions and are matched through
        /// IsAllowed; the comparer entry is the type a Dictionary with string keys writes for its
        /// default comparer.
        /// </summary>
        private static readonly HashSet<Type> AllowedTypes = new HashSet<Type>
        {
            typeof(TaskItemCollection), typeof(GroupItemCollection), typeof(ResourceItemCollection), typeof(CalendarCollection),
            typeof(SkillItemCollection), typeof(clsProject), typeof(TaskItem), typeof(GroupItem), typeof(ResourceItem), typeof(Calendar),
            typeof(SkillItem), typeof(SkillItemList), typeof(TaskRelationCollection), typeof(TaskRelation), typeof(ResourceRelationCollection),
            typeof(ResourceRelation), typeof(WorkingDays), typeof(WorkingHourCollection), typeof(WorkingHour),
            typeof(CalendarExceptionCollection), typeof(CalendarException), typeof(BarFormatStyle), typeof(LineStyle), typeof(ForegroundStyle),
            typeof(BackgroundStyle), typeof(GlossyBackgroundStyle), typeof(Granularities), typeof(TaskItem.TaskTypes),
            typeof(TaskItem.DurationTypes), typeof(TaskItem.TaskStates), typeof(TaskItem.TaskPriorities), typeof(TaskItem.TaskHappiness),
            typeof(TaskCalendarCombinationModes), typeof(TaskRelationTypes), typeof(TaskRelationModes), typeof(GradientBlendStyle),
            typeof(object), typeof(string), typeof(decimal), typeof(DateTime), typeof(TimeSpan), typeof(List<>), typeof(Dictionary<,>),
            typeof(KeyValuePair<,>), EqualityComparer<string>.Default.GetType(), typeof(Image), typeof(Bitmap), typeof(Font),
            typeof(FontStyle), typeof(GraphicsUnit), typeof(Color), typeof(ContentAlignment), typeof(DashStyle), typeof(HatchStyle),
            typeof(LinearGradientMode)
        };

        private static bool IsAllowed(Type type)
        {
            // Arrays are unwrapped recursively: int[][] goes to int[], then to int, which is
            // primitive and so allowed.
            if (type.IsArray) return IsAllowed(type.GetElementType());
            if (type.IsPrimitive || AllowedTypes.Contains(type)) return true;
            // Example: List<TaskItem> passes because List<> and TaskItem are both listed;
            // List<Type> fails on its argument.
            if (!type.IsGenericType || !AllowedTypes.Contains(type.GetGenericTypeDefinition())) return false;
            foreach (Type argument in type.GetGenericArguments())
                if (!IsAllowed(argument)) return false;
            return true;
        }

        public override Type BindToType(string assemblyName, string typeName)
        {
            string shortName = assemblyName;
            int comma = assemblyName.IndexOf(',');
            if (comma >= 0) shortName = assemblyName.Substring(0, comma).Trim();
            string ownName = OwnAssembly.GetName().Name;
            if (shortName == ownName || shortName == "KS.Gantt")
            {
                // The namespace prefix and assembly references inside generic argument brackets
                // are rewritten. A type that is not found or not allowed here falls through to the
                // general lookup below rather than failing at once.
                string own = typeName.Replace("KS.Gantt.", "Ixdaza.Gantt.").Replace("[KS.Gantt,", "[" + ownName + ",");
                Type t = OwnAssembly.GetType(own, false);
                if (t != null && IsAllowed(t)) return t;
            }
            // Generic arguments may name the own assembly with a version; drop the versions.
            string typeNameNoVersion = typeName.Replace("KS.Gantt", ownName);
            // Most specific first: the full assembly name, then the short name with any version,
            // then the type name alone.
            Type type = Type.GetType(typeNameNoVersion + ", " + assemblyName, false);
            if (type == null) type = Type.GetType(typeNameNoVersion + ", " + shortName, false);
            if (type == null) type = Type.GetType(typeNameNoVersion, false);
            // An own-assembly type that fell through because it was not allowed also ends here.
            if (type == null || !IsAllowed(type))
                throw new SerializationException("The file holds a type that is not part of a chart: " + typeName);
            return type;
        }
    }
}
