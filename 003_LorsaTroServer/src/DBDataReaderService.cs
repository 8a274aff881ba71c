/*
 * Presents a list of dictionaries, one per row, as a forward-only DbDataReader, so code written
 * against ADO.NET can read rows that arrived as JSON. A cursor starts before the first row and
 * Read moves it forward. The typed getters then look up the current row, turning an ordinal into a
 * key by its position in that row's key order. Column names, count and types come from the first
 * row only, so each row is expected to carry the same keys in the same order.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;
namespace LorsaTro.Server
{
    public class DBDataReaderService : DbDataReader
    {
        /// <summary>
        /// Backs IsClosed. It becomes false once the constructor has stored the rows, and only
        /// Close sets it back to true; closing does not stop later reads.
        /// </summary>
        private bool isClosedValue;

        /// <summary>
        /// Row data, with one dictionary per row mapping column name to value. HasRows, FieldCount
        /// and GetName dereference it directly.
        /// </summary>
        public System.Collections.Generic.List<System.Collections.Generic.Dictionary<string, object>> dict;

        /// <summary>
        /// Cursor into dict. It is -1 before the first Read and grows by one on each Read that
        /// passes the guard.
        /// </summary>
        private int index;
        public override bool HasRows
        {
            get
            {
                return dict.Count > 0;
            }
        }

        /// <summary>
        /// Keeps the caller's list itself, not a copy, so later changes to that list are seen
        /// through this reader.
        /// </summary>
        public DBDataReaderService(System.Collections.Generic.List<System.Collections.Generic.Dictionary<string, object>> dict)
        {
            isClosedValue = true;
            this.dict = new System.Collections.Generic.List<System.Collections.Generic.Dictionary<string, object>>();
            index = -1;
            this.dict = dict;
            isClosedValue = false;
        }

        /// <summary>
        /// Returns false at once for an empty list; otherwise it advances the cursor and reports
        /// whether it still points at a row. With 2 rows the calls return true (index 0), true (1),
        /// false (2), then false again with index 3. After that the guard 2 &lt; 3 holds, so the
        /// index stops moving.
        /// </summary>
        public override bool Read()
        {
            if (dict.Count == 0 || dict.Count < this.index)
            {
                return false;
            }
            else
            {
                this.index = this.index + 1;
                return dict.Count > this.index;
            }
        }

        /// <summary>
        /// Matches names case-insensitively against the first row's keys, and the position in that
        /// key list is the ordinal. For keys Id and Name, GetOrdinal("NAME") gives 1. An empty
        /// result gives 0 and an unknown name gives -1.
        /// </summary>
        public override int GetOrdinal(string p1)
        {
            if (dict.Count == 0)
            {
                return 0;
            }
            else
            {
                int res = dict[0].Keys.Select(ks => ks.ToLower()).ToList().IndexOf(p1.ToLower());
                if (res == -1)
                {
                    return -1;
                }
                else
                {
                    return res;
                }
            }
        }

        /// <summary>
        /// The guard returns null when there are no rows. Otherwise p1 selects the p1-th key of the
        /// current row and the raw stored object is returned unchanged.
        /// </summary>
        public override object GetValue(int p1)
        {
            if (dict.Count == 0 || dict.Count < this.index)
            {
                return null;
            }
            else
            {
                string key = dict[this.index].Keys.ToList()[p1];
                return dict[this.index][key];
            }
        }

        /// <summary>
        /// Convert.ToInt32 accepts boxed numbers and numeric strings and turns a null cell into 0.
        /// A double is rounded to even, so 2.5 gives 2, and a value outside the int range throws
        /// OverflowException.
        /// </summary>
        public override int GetInt32(int p1)
        {
            if (dict.Count == 0 || dict.Count < this.index)
            {
                return 0;
            }
            else
            {
                string key = dict[this.index].Keys.ToList()[p1];
                return Convert.ToInt32(dict[this.index][key]);
            }
        }

        /// <summary>
        /// Same lookup as GetInt32, widened to long. Convert.ToInt64 turns a null cell into 0.
        /// </summary>
        public override long GetInt64(int p1)
        {
            if (dict.Count == 0 || dict.Count < this.index)
            {
                return 0L;
            }
            else
            {
                string key = dict[this.index].Keys.ToList()[p1];
                return Convert.ToInt64(dict[this.index][key]);
            }
        }

        public override double GetDouble(int p1)
        {
            if (dict.Count == 0 || dict.Count < this.index)
            {
                return 0d;
            }
            else
            {
                string key = dict[this.index].Keys.ToList()[p1];
                return Convert.ToDouble(dict[this.index][key]);
            }
        }

        /// <summary>
        /// Returns the cell's ToString text, so numbers come back formatted. A null cell makes the
        /// ToString call throw NullReferenceException.
        /// </summary>
        public override string GetString(int p1)
        {
            if (dict.Count == 0 || dict.Count < this.index)
            {
                return null;
            }
            else
            {
                string key = dict[this.index].Keys.ToList()[p1];
                return dict[this.index][key].ToString();
            }
        }

        /// <summary>
        /// Uses the Visual Basic runtime's Conversions.ToByte, so the value must fit in 0 to 255.
        /// </summary>
        public override byte GetByte(int p1)
        {
            if (dict.Count == 0 || dict.Count < this.index)
            {
                return 0;
            }
            else
            {
                string key = dict[this.index].Keys.ToList()[p1];
                return Conversions.ToByte(dict[this.index][key]);
            }
        }

        /// <summary>
        /// Same lookup and result as GetValue, offered as a public method outside the DbDataReader
        /// contract.
        /// </summary>
        public object ReadProp(int p1)
        {
            if (dict.Count == 0 || dict.Count < this.index)
            {
                return null;
            }
            else
            {
                string key = dict[this.index].Keys.ToList()[p1];
                return dict[this.index][key];
            }
        }

public override int Depth
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Counts the keys of the first row only, whatever later rows hold.
        /// </summary>
        public override int FieldCount
        {
            get
            {
                if (dict.Count == 0)
                {
                    return 0;
                }
                else
                {
                    return dict[0].Count;
                }
            }
        }

        public override bool GetBoolean(int ordinal)
        {
            return false;
        }

        public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length)
        {
            return 0;
        }

        public override char GetChar(int ordinal)
        {
            return '\0';
        }

        public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length)
        {
            return 0;
        }

        public override string GetDataTypeName(int ordinal)
        {
            return null;
        }

        public override DateTime GetDateTime(int ordinal)
        {
            return DateTime.MinValue;
        }

        public override decimal GetDecimal(int ordinal)
        {
            return decimal.Zero;
        }

        public override System.Collections.IEnumerator GetEnumerator()
        {
            return null;
        }

        /// <summary>
        /// Reports the runtime type of the first row's value at that position. A null value, or an
        /// ordinal past the last key (ElementAtOrDefault then gives null), reports typeof(object).
        /// </summary>
        public override Type GetFieldType(int ordinal)
        {
            if (dict.Count == 0)
            {
                return null;
            }
            else
            {
                object value = dict[0].Values.ElementAtOrDefault(ordinal);
                return value == null ? typeof(object) : value.GetType();
            }
        }

        public override float GetFloat(int ordinal)
        {
            return 0.0f;
        }

        public override System.Guid GetGuid(int ordinal)
        {
            return new System.Guid();
        }

        public override short GetInt16(int ordinal)
        {
            return 0;
        }

        /// <summary>
        /// Takes the key name from the first row; an ordinal past the last key gives null.
        /// </summary>
        public override string GetName(int ordinal)
        {
            if (dict.Count == 0)
            {
                return null;
            }
            else
            {
                return dict[0].Keys.ElementAtOrDefault(ordinal);
            }
        }

        public override DataTable GetSchemaTable()
        {
            return null;
        }

        /// <summary>
        /// Copies the current row's values in key order, up to the shorter of the array length and
        /// the column count. An array of 5 and a row of 3 copies 3 values, returns 3 and leaves
        /// slots 3 and 4 untouched.
        /// </summary>
        public override int GetValues(object[] values)
        {
            if (dict.Count == 0)
            {
                return 0;
            }

            var dictv = dict[this.index].Values.ToList();
            int copied = Math.Min(values.Count(), dictv.Count);
            for (int j = 0, loopTo = copied - 1; j <= loopTo; j++)
                values[j] = dictv.ElementAt(j);
            return copied;
        }

        public override bool IsClosed
        {
            get
            {
                return isClosedValue;
            }
        }

        public override bool IsDBNull(int ordinal)
        {
            return false;
        }

        public override object this[int ordinal]
        {
            get
            {
                return null;
            }
        }

        public override object this[string name]
        {
            get
            {
                // Looks the name up with the row dictionary's own key comparer, not the
                // case-insensitive match of GetOrdinal. A missing key throws KeyNotFoundException.
                return dict[this.index][name];
            }
        }

        /// <summary>
        /// Does not move the cursor, because only one result set exists. It is true while the index
        /// is below the row count: with 2 rows it is true before Read and after the first two
        /// Reads, and false once the third Read moves the index to 2.
        /// </summary>
        public override bool NextResult()
        {
            if (dict.Count == 0)
            {
                return false;
            }
            else if (this.index < dict.Count)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        public override int RecordsAffected
        {
            get
            {
                return 0;
            }
        }

        public override void Close()
        {
            // Only flips the flag; dict stays readable.
            isClosedValue = true;
        }
    }
}
