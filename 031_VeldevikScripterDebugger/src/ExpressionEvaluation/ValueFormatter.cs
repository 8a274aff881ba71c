/*
 * Turns a debugger value into display text in C# or Visual Basic literal syntax. It picks the form
 * from the value's runtime type in a fixed order: null, string, char, bool, enum, DateTime,
 * primitive numbers and decimal, exceptions, arrays, other collections, and finally the object's
 * own text in braces. Numbers and dates use the invariant culture, so the text does not depend on
 * the machine's regional settings.
 */
using System;
using System.Collections;
using System.Globalization;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
    /// <summary>
    /// Writes a value the way the script's language would write it in source: quoted strings,
    /// Nothing or null, True or true; other objects as {their text} or {their type}.
    /// </summary>
    internal static class ValueFormatter
    {
        /// <summary>
        /// Never returns null: the last branch falls back to the type's full name when ToString
        /// gives null.
        /// </summary>
        public static string Format(object value, bool visualBasic)
        {
            if (value == null)
                return visualBasic ? "Nothing" : "null";
            if (value is string)
            {
                var text = (string)value;
                // Visual Basic only doubles embedded quotes, so a"b becomes "a""b". C# escapes
                // backslashes first so the escapes added afterwards are not doubled again: a\b"c
                // becomes "a\\b\"c". Other control characters are left as they are.
                return visualBasic
                    ? "\"" + text.Replace("\"", "\"\"") + "\""
                    : "\"" + text.Replace("\\", "\\\\").Replace("\"", "\\\"").Replace("\r", "\\r").Replace("\n", "\\n").Replace("\t", "\\t") + "\"";
            }
            // The character is not escaped: x shows as "x"c in Visual Basic and 'x' in C#.
            if (value is char)
                return visualBasic ? "\"" + value + "\"c" : "'" + value + "'";
            if (value is bool)
                return visualBasic ? ((bool)value ? "True" : "False") : ((bool)value ? "true" : "false");
            if (value is Enum)
                return value.ToString();
            if (value is DateTime)
                return ((DateTime)value).ToString(visualBasic ? "#M/d/yyyy h:mm:ss tt#" : "G", CultureInfo.InvariantCulture);
            // && binds tighter than ||, so this reads (formattable and primitive) or decimal;
            // decimal is not a primitive type and needs its own test. A null format with the
            // invariant culture gives 1.5, never 1,5.
            if (value is IFormattable && value.GetType().IsPrimitive || value is decimal)
                return ((IFormattable)value).ToString(null, CultureInfo.InvariantCulture);

            var type = value.GetType();
            // An exception shows its type and message, for example
            // {System.InvalidOperationException: text}.
            var exception = value as Exception;
            if (exception != null)
                return "{" + type.FullName + ": " + exception.Message + "}";
            var collection = value as ICollection;
            // Arrays also implement ICollection, so they must be tested before the collection
            // branch or they would show as Count = n.
            if (type.IsArray)
            {
                var array = (Array)value;
                // Shows the element type and each dimension's length: a 2 by 3 int array gives
                // {System.Int32[2,3]} in C# and {System.Int32(2,3)} in Visual Basic.
                return string.Format("{{{0}}}", TypeName(type.GetElementType()) + (visualBasic ? "(" + Dimensions(array) + ")" : "[" + Dimensions(array) + "]"));
            }
            if (collection != null)
                return string.Format("Count = {0}", collection.Count);

            string shown;
            // Arbitrary ToString code may throw. The display then names the type and the exception
            // instead, for example {T (NullReferenceException)}.
            try
            {
                shown = value.ToString();
            }
            catch (Exception ex)
            {
                shown = string.Format("{0} ({1})", type.FullName, ex.GetType().Name);
            }
            return "{" + (shown ?? type.FullName) + "}";
        }

        /// <summary>
        /// One length per rank, comma-joined, so a 2 by 3 array gives "2,3".
        /// </summary>
        private static string Dimensions(Array array)
        {
            var parts = new string[array.Rank];
            for (var i = 0; i < array.Rank; i++)
                parts[i] = array.GetLength(i).ToString(CultureInfo.InvariantCulture);
            return string.Join(",", parts);
        }

        /// <summary>
        /// FullName is null for some types, such as generic type parameters, so the short name is
        /// used then.
        /// </summary>
        private static string TypeName(Type type)
        {
            return type.FullName ?? type.Name;
        }
    }
}
