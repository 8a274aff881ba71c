using System.Data.Common;

namespace LorsaTro.Server
{
    /// <summary>
    /// The provider factory that DbProviderFactories hands to LorsaTro.Data.ConnectionManager for
    /// EProvider.WebServices (invariant name "lorsatro.server"): it makes the connections,
    /// commands, parameters and data adapters of the web-service provider.
    /// </summary>
    public sealed class DbProviderFactoryService : DbProviderFactory
    {
        public static readonly DbProviderFactoryService Instance = new DbProviderFactoryService();

        private DbProviderFactoryService()
        {
        }

        public override DbConnection CreateConnection()
        {
            return new DbConnectionService();
        }

        public override DbCommand CreateCommand()
        {
            return new DbCommandService();
        }

        public override DbParameter CreateParameter()
        {
            return new DbParameterService();
        }

        public override DbDataAdapter CreateDataAdapter()
        {
            return new DbDataAdapterService();
        }
    }
}
