namespace LorsaTro.Server
{
    /// <summary>
    /// The database a command runs against, as the web API receives it in the "db" member of
    /// every request: the server address the client calls, the database name, the credentials
    /// and the proxy, all read from the connection string by DbCommandService.DB.
    /// </summary>
    public class Database
    {
        public Database()
        {
            DatabaseName = "";
            Server = "";
            Username = "";
            Password = "";
            Proxy = "";
        }

        public string DatabaseName { get; set; }

        public string Server { get; set; }

        public string Username { get; set; }

        public string Password { get; set; }

        public string Proxy { get; set; }
    }
}
