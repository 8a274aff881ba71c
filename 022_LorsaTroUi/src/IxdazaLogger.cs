namespace LorsaTro.Ui
{
    /// <summary>
    /// The log of this part (NLog; where it writes is set by the program's NLog configuration).
    /// </summary>
    internal static class IxdazaLogger
    {
        public static readonly NLog.Logger Logger = NLog.LogManager.GetLogger("LorsaTro.Ui");
    }
}
