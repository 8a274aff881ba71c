using System;
using System.Reflection;
using System.Runtime.Serialization;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Lets saved charts load after the control's assembly version changed: types of the
    /// control's own assembly (also when saved under an older assembly name) are taken from the
    /// loaded assembly; other types are resolved as written.
    /// </summary>
    public sealed class VersionIndependentDeserializationBinder : SerializationBinder
    {
        private static readonly Assembly OwnAssembly = typeof(Gantt).Assembly;

        public override Type BindToType(string assemblyName, string typeName)
        {
            string shortName = assemblyName;
            int comma = assemblyName.IndexOf(',');
            if (comma >= 0) shortName = assemblyName.Substring(0, comma).Trim();
            string ownName = OwnAssembly.GetName().Name;
            if (shortName == ownName || shortName == "KS.Gantt")
            {
                string own = typeName.Replace("KS.Gantt.", "Ixdaza.Gantt.").Replace("[KS.Gantt,", "[" + ownName + ",");
                Type t = OwnAssembly.GetType(own, false);
                if (t != null) return t;
            }
            // Generic arguments may name the own assembly with a version; drop the versions.
            string typeNameNoVersion = typeName.Replace("KS.Gantt", ownName);
            Type type = Type.GetType(typeNameNoVersion + ", " + assemblyName, false);
            if (type == null) type = Type.GetType(typeNameNoVersion + ", " + shortName, false);
            if (type == null) type = Type.GetType(typeNameNoVersion, false);
            return type;
        }
    }
}
