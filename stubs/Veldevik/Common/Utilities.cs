// Stand-in for Veldevik.Common.Check and Veldevik.Common.Utilities of the Veldevik library: small
// helpers for argument checks and disposal.
using System;

namespace Veldevik.Common
{
    public static class Check
    {
        public static Exception GetEnumValueNotSupportedException(object value)
        {
            return new NotSupportedException(string.Format("The value {0} of {1} is not supported.",
                value, value == null ? "enum" : value.GetType().Name));
        }
    }

    public static class Utilities
    {
        /// <summary>Disposes the object, if any, and clears the reference.</summary>
        public static void Dispose<T>(ref T value) where T : class, IDisposable
        {
            var disposable = value;
            value = null;
            if (disposable != null)
                disposable.Dispose();
        }
    }
}
