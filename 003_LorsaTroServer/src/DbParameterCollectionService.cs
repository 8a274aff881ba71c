/*
 * Keeps parameters in a plain list in insertion order, so the index Add returns stays valid until
 * an Insert or Remove shifts later entries. Every member that takes a name (Contains,
 * GetParameter, RemoveAt, SetParameter) resolves it through IndexOf(string), which returns the
 * first match when two parameters share a name.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;

namespace LorsaTro.Server
{
    /// <summary>
    /// The parameters of a DbCommandService. DbCommandService.ParametersService reads them in
    /// order and sends them with the query; a parameter is found by its name without regard
    /// to case.
    /// </summary>
    public class DbParameterCollectionService : DbParameterCollection
    {
        /// <summary>
        /// Backing list; positions in it are the indexes that Add, Insert, RemoveAt and the integer
        /// lookups use.
        /// </summary>
        private List<DbParameter> parameters;

        /// <summary>
        /// Object handed out by SyncRoot; none of the members shown here lock on it.
        /// </summary>
        private object syncRoot;

        public DbParameterCollectionService()
        {
            parameters = new List<DbParameter>();
            syncRoot = new object();
        }

        public override int Count
        {
            get
            {
                return parameters.Count;
            }
        }

        public override object SyncRoot
        {
            get
            {
                return syncRoot;
            }
        }

        /// <summary>
        /// The cast throws InvalidCastException for a value that is not a DbParameter; the returned
        /// index is the new last position, e.g. 2 after two earlier adds.
        /// </summary>
        public override int Add(object value)
        {
            parameters.Add((DbParameter)value);
            return parameters.Count - 1;
        }

        public override void AddRange(Array values)
        {
            foreach (object value in values)
            {
                Add(value);
            }
        }

        public override void Clear()
        {
            parameters.Clear();
        }

        public override bool Contains(object value)
        {
            return IndexOf(value) != -1;
        }

        public override bool Contains(string value)
        {
            return IndexOf(value) != -1;
        }

        public override void CopyTo(Array array, int index)
        {
            ((System.Collections.ICollection)parameters).CopyTo(array, index);
        }

        public override System.Collections.IEnumerator GetEnumerator()
        {
            return parameters.GetEnumerator();
        }

        protected override DbParameter GetParameter(int index)
        {
            return parameters[index];
        }

        /// <summary>
        /// Serves the base class's name indexer; a missing name raises IndexOutOfRangeException
        /// that carries the name, instead of returning null.
        /// </summary>
        protected override DbParameter GetParameter(string parameterName)
        {
            int index = IndexOf(parameterName);
            if (index == -1)
            {
                throw new IndexOutOfRangeException(string.Format("Parameter '{0}' not found.", parameterName));
            }

            return parameters[index];
        }

        public override int IndexOf(object value)
        {
            return parameters.IndexOf(value as DbParameter);
        }

        public override int IndexOf(string parameterName)
        {
            // Ordinal case-insensitive match, so "@Id" and "@ID" resolve to the same entry; -1
            // when none matches.
            return parameters.FindIndex(param => string.Equals(param.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase));
        }

        public override void Insert(int index, object value)
        {
            parameters.Insert(index, (DbParameter)value);
        }

        public override void Remove(object value)
        {
            parameters.Remove((DbParameter)value);
        }

        public override void RemoveAt(int index)
        {
            parameters.RemoveAt(index);
        }

        /// <summary>
        /// With an unknown name IndexOf yields -1 and List.RemoveAt throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public override void RemoveAt(string parameterName)
        {
            parameters.RemoveAt(IndexOf(parameterName));
        }

        protected override void SetParameter(int index, DbParameter value)
        {
            parameters[index] = value;
        }

        /// <summary>
        /// Replaces the first entry with that name; an unknown name gives index -1 and the list
        /// indexer throws ArgumentOutOfRangeException.
        /// </summary>
        protected override void SetParameter(string parameterName, DbParameter value)
        {
            parameters[IndexOf(parameterName)] = value;
        }
    }
}
