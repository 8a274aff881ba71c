using System.Data.Common;

namespace LorsaTro.Server
{
    /// <summary>
    /// Data adapter of the web-service provider: it fills tables from the DBDataReaderService
    /// that its select command returns.
    /// </summary>
    public class DbDataAdapterService : DbDataAdapter
    {
        public DbDataAdapterService()
        {
        }
    }
}
