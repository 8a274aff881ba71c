/*
 * Defines a reader base whose virtual members return fixed values, for subclasses to override.
 * HasRows and Read always return true, the typed getters return null or zero, and both enumerators
 * return null. Read returns true on every call, so a loop driven only by it never ends unless a
 * subclass overrides it.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;

namespace LorsaTro.Server
{
    public class DbDataReader2 : IDisposable, IEnumerable<string>
    {
        #region : IDisposable Support :

        // To détecter les appels redondants
        private bool disposedValue;

        public DbDataReader2()
        {
        }

        public virtual bool HasRows
        {
            get
            {
                return true;
            }
        }

        public virtual object GetValue(int ordinal)
        {
            return null;
        }

        public virtual int GetOrdinal(string columnName)
        {
            return 0;
        }

        public virtual string GetString(int p1)
        {
            return null;
        }

        public virtual int GetInt32(int p1)
        {
            return 0;
        }

        public virtual bool Read()
        {
            return true;
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
            }

            // The base Dispose(bool) only records that it ran. Dispose passes true and then
            // suppresses finalization.
            this.disposedValue = true;
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        #endregion

        public virtual IEnumerator<string> GetEnumerator()
        {
            return null;
        }

        public virtual System.Collections.IEnumerator GetEnumerator1()
        {
            return null;
        }

        /// <summary>
        /// Non-generic enumeration forwards to the virtual GetEnumerator1, so subclasses change it
        /// by overriding that method. foreach uses the generic GetEnumerator, which returns null
        /// here, so enumerating the base type throws NullReferenceException.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator1();
        }

        public virtual double GetDouble(int p1)
        {
            return 0;
        }

        public virtual byte GetByte(int p1)
        {
            return 0;
        }

        public virtual long GetInt64(int p1)
        {
            return 0;
        }
    }
}
