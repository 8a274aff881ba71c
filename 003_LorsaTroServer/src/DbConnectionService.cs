/*
 * Acts as a DbConnection that only holds settings: the connection string, a database name, an
 * optional shared HttpClient and a state flag. Open and Close toggle that flag without any network
 * activity. CreateDbCommand hands each command this connection and its client, and the HTTP work
 * and connection-string parsing happen in DbCommandService.
 */
using System;
using System.Net.Http;
using System.Data;
using System.Data.Common;

namespace LorsaTro.Server
{
    public class DbConnectionService : DbConnection, IDisposable
    {
        private string dataSourceValue;

        private string connectionStringValue;

        private ConnectionState stateValue;


        /// <summary>
        /// When set with a BaseAddress before commands are created, every command reuses it and
        /// does not dispose it. Otherwise each command builds and owns its own client.
        /// </summary>
        public HttpClient client;

        private string databaseValue;
        public DbConnectionService()
        {
            stateValue = ConnectionState.Closed;
            client = null;
            databaseValue = "";
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            return null;
        }

        public override void ChangeDatabase(string databaseName)
        {
            // Only stores the name. DbCommandService.DB starts from it, but an Initial Catalog in
            // the connection string takes precedence.
            databaseValue = databaseName;
        }

        #region : Dispose.
        // Flag: Has Dispose already been called?
        private bool disposedValue = false;

        // Instead of implementing IDisposable's Dispose,
        // create a new method that has a disposing parameter.
        protected new virtual void Dispose(bool disposing)
        {
            // Records disposal only; the shared client is not released here.
            if (!disposedValue)
            {
            }

            disposedValue = true;
        }

        // This new method will be used by consumers of
        // this class to get rid of unmanaged resources.
        public new void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
        #endregion
        public override void Close()
        {
            stateValue = ConnectionState.Closed;
        }

        public override string ConnectionString
        {
            get
            {
                return connectionStringValue;
            }

            set
            {
                connectionStringValue = value;
            }
        }

        protected override DbCommand CreateDbCommand()
        {
            var cmd = new DbCommandService();
            // Must precede InstatiateClient. When client is null or has no BaseAddress, the
            // command builds its own client from DB, which reads this connection.
            cmd.Connection = this;
            cmd.InstatiateClient(client);
            return cmd;
        }

        public override string Database
        {
            get
            {
                return databaseValue;
            }
        }

        public override string DataSource
        {
            get
            {
                return dataSourceValue;
            }
        }

        public override void Open()
        {
            // Only marks the state; no request is sent until a command executes.
            stateValue = ConnectionState.Open;
        }

        public override string ServerVersion
        {
            get
            {
                return null;
            }
        }

        public override System.Data.ConnectionState State
        {
            get
            {
                return (System.Data.ConnectionState)stateValue;
            }
        }
    }
}
