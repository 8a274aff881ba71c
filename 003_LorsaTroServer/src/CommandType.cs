namespace LorsaTro.Server
{
    /// <summary>
    /// Command type kept by DbCommandService; the values match System.Data.CommandType, which is
    /// cast to and from it.
    /// </summary>
    public enum CommandType
    {
        Text = 1,
        StoredProcedure = 4,
        TableDirect = 512,
    }
}
