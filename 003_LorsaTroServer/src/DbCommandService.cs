/*
 * Implements DbCommand by sending each execution as JSON over HTTP to a remote service instead of
 * talking to a database directly. Each Execute method first ensures an HttpClient, either adopted
 * from the connection or built from the proxy and server parsed out of the connection string. It
 * then packs the command text, copied parameters and parsed connection settings into one object
 * and posts it to an api/database endpoint. The JSON reply becomes a reader, a row count or a
 * scalar, and any failure, including a non-success status, surfaces as
 * DatabaseNotAccessibleException. Connection must be set before executing, because DB reads its
 * connection string and database name.
 */
using System;
using System.Net.Http;
using System.Data;
using System.Data.Common;
using System.Threading.Tasks;
using Microsoft.VisualBasic.CompilerServices;
namespace LorsaTro.Server
{
public class DbCommandService : DbCommand, IDisposable
{
    /// <summary>
    /// The HTTP client used for every request. ownsClient records whether this command created it,
    /// which decides whether Dispose releases it.
    /// </summary>
    private HttpClient client;
    private bool ownsClient;

    private string staticAddress;
    public DbCommandService()
    {
        client = null;
        staticAddress = "";
        parametersList = new DbParameterCollectionService();
        this.useProxy = true;
    }

    /// <summary>
    /// Builds fresh DbParameterService copies holding only type, name, size and value, and these
    /// copies are what gets serialized into each request. Direction is not copied, so every copy
    /// keeps its default.
    /// </summary>
    public System.Collections.Generic.List<DbParameter> ParametersService
    {
        get
        {
            var newparametersList = new System.Collections.Generic.List<DbParameter>();
            foreach (DbParameter param in parametersList)
            {
                DbParameterService dbParam = new DbParameterService();
                dbParam.DbType = param.DbType;
                dbParam.ParameterName = param.ParameterName;
                dbParam.Size = param.Size;
                if (dbParam.DbType == System.Data.DbType.Binary && param.Value is byte[])
                {
                    // Binary values are sent as base64 strings
                    dbParam.Value = Convert.ToBase64String((byte[])param.Value);
                }
                else
                {
                    dbParam.Value = param.Value;
                }

                newparametersList.Add(dbParam);
            }

            return newparametersList;
        }
    }

    public void InstatiateClient(HttpClient client2 = null)
    {
        if ((client2 != null) && (client2.BaseAddress != null))
        {
            client = client2;
            ownsClient = false;
        }

        if (client == null)
        {
            if (DB.Proxy.Length > 0)
            {
                // The WebProxy is created with bypassOnLocal false, so even local addresses go
                // through the proxy.
                var handler = new HttpClientHandler
                {
                    Proxy = new System.Net.WebProxy(DB.Proxy, false),
                    UseProxy = true,
                };
                client = new HttpClient(handler);
            }
            else
            {
                client = new HttpClient();
            }

            string server = DB.Server;
            if (server.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
            {
                client.BaseAddress = new Uri(server);
            }
            else
            {
                client.BaseAddress = new Uri("http://" + server.Replace("http://", ""));
            }

            ownsClient = true;
        }
    }

    #region : Dispose.
    // Flag: Has Dispose already been called?
    private bool disposedValue = false;

    // Instead of implementing IDisposable's Dispose,
    // create a new method that has a disposing parameter.
    protected new virtual void Dispose(bool disposing)
    {
        if (!disposedValue)
        {
            // Releases only a client this command created; a client lent by the connection is left
            // to its owner. These Dispose methods hide Component's rather than override them, so a
            // direct Dispose call on a DbCommand-typed reference runs the base version and leaves
            // the client alone. A call through this type, or through IDisposable (which the class
            // re-implements), reaches this version.
            if (disposing && ownsClient && client != null)
            {
                client.Dispose();
                client = null;
            }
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

    public Task<byte[]> GetInflateByteArray()
    {
        InstatiateClient();
        return null;
    }

    public override void Cancel()
    {
    }

    public override string CommandText
    {
        get
        {
            return commandTextValue;
        }

        set
        {
            commandTextValue = value;
        }
    }

    public override int CommandTimeout
    {
        get
        {
            return commandTimeoutValue;
        }

        set
        {
            commandTimeoutValue = value;
        }
    }

    public override System.Data.CommandType CommandType
    {
        get
        {
            // Stored as the project's own CommandType enum. The casts convert by numeric value, so
            // both enums must share numbers for a value to keep its meaning.
            return (System.Data.CommandType)commandTypeValue;
        }

        set
        {
            commandTypeValue = (LorsaTro.Server.CommandType)value;
        }
    }

    protected override DbParameter CreateDbParameter()
    {
        return new DbParameterService();
    }

    protected override DbConnection DbConnection
    {
        get
        {
            // Stored as IDbConnection and cast back. DB reads Database and ConnectionString from
            // this object.
            return (DbConnection)connectionValue;
        }

        set
        {
            connectionValue = value;
        }
    }

    protected override DbParameterCollection DbParameterCollection
    {
        get
        {
            // Parameters added through the command land in this list, which ParametersService
            // reads when the request is built.
            return parametersList;
        }
    }

    protected override DbTransaction DbTransaction
    {
        get
        {
            return null;
        }

        set
        {
        }
    }

    public override bool DesignTimeVisible
    {
        get
        {
            return false;
        }

        set
        {
        }
    }

    private IDbConnection connectionValue;
    private string commandTextValue;
    private System.Data.Common.DbTransaction transactionValue;
    private DbParameterCollectionService parametersList;
    private int commandTimeoutValue;
    private LorsaTro.Server.CommandType commandTypeValue;
    private bool useProxy;

    protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
    {
        InstatiateClient();
        try
        {
            client.DefaultRequestHeaders.Accept.Add(new System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"));
            // BUG C'est un bug Entity Framowork de gensrer ce genre de requête
            if (commandTextValue.Contains("select RowID,*"))
            {
                // Removes every RowID, in the stored text, so "select RowID,* from T" becomes
                // "select * from T". Later reads of CommandText also see the edited text.
                commandTextValue = commandTextValue.Replace("RowID,", "");
            }

            // The payload always has three members: query, parameters and db. db is the full
            // Database object parsed from the connection string, including any user name and
            // password it carries.
            var command = new
            {
                query = commandTextValue,
                parameters = ParametersService,
                db = DB,
            };
            var stringContent = new StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(command).ToString(), System.Text.Encoding.UTF8, "application/json");
            // Result blocks the calling thread until the reply arrives. A transport failure
            // surfaces as AggregateException and is wrapped by the catch below.
            var responsesMsg = client.PostAsync("api/database/ExecuteReader", stringContent).Result;

            // Horrible code but it's work
            var resultList = new System.Collections.Generic.List<System.Collections.Generic.Dictionary<string, object>>();
            if (responsesMsg.IsSuccessStatusCode)
            {
                // The body is deserialized twice. If it is a JSON string that holds the array, the
                // first pass yields that inner text. If it is a plain array, the first pass gives
                // a token whose ToString re-emits the JSON. Either way the second pass reads a
                // list of row dictionaries.
                var response = Newtonsoft.Json.JsonConvert.DeserializeObject(responsesMsg.Content.ReadAsStringAsync().Result);
                resultList = Newtonsoft.Json.JsonConvert.DeserializeObject<System.Collections.Generic.List<System.Collections.Generic.Dictionary<string, object>>>(response.ToString());
            }
            else
            {
                // Thrown inside the try, so the catch wraps it again, and the caller sees this
                // exception as the inner exception of a second one.
                throw new LorsaTro.Data.DatabaseNotAccessibleException(DB.Server, DB.DatabaseName, false, null);
            }

            return new DBDataReaderService(resultList);
        }
        catch (Exception ex)
        {
            throw new LorsaTro.Data.DatabaseNotAccessibleException(DB.Server, DB.DatabaseName, false, ex);
        }
    }

    public override int ExecuteNonQuery()
    {
        try
        {
            InstatiateClient();
            int affectedRows = -1;

            var command = new
            {
                query = commandTextValue,
                parameters = ParametersService,
                db = DB,
            };
            client.DefaultRequestHeaders.Accept.Add(new System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"));
            var stringContent = new StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(command).ToString(), System.Text.Encoding.UTF8, "application/json");
            // Same payload as the reader path, posted to the non-query endpoint.
            var responsesMsg = client.PostAsync("api/database/ExecuteNonQuery", stringContent).Result;

            if (responsesMsg.IsSuccessStatusCode)
            {
                var rslt = Newtonsoft.Json.JsonConvert.DeserializeObject(responsesMsg.Content.ReadAsStringAsync().Result);
                // TryParse always overwrites the initial -1: a reply of 3 yields 3, and a
                // non-numeric reply yields 0.
                int.TryParse(Conversions.ToString(rslt), out affectedRows);
            }
            else
            {
                if (responsesMsg.Content != null)
                {
                    string errorContent = responsesMsg.Content.ReadAsStringAsync().Result;
                }

                throw new LorsaTro.Data.DatabaseNotAccessibleException(DB.Server, DB.DatabaseName, false, null);
            }

            return affectedRows;
        }
        catch (Exception ex)
        {
            throw new LorsaTro.Data.DatabaseNotAccessibleException(DB.Server, DB.DatabaseName, false, ex);
        }
    }

    /// <summary>
    /// Parses the connection string afresh on every access into a new Database. The string must
    /// begin with Data Source=, followed by ;Key=value parts. Each value runs to the next
    /// recognized key after it, or to the end. "Data Source=srv:5000;Initial Catalog=Shop;User
    /// ID=u;Password=p" gives Server srv:5000, DatabaseName Shop, Username u and Password p.
    /// </summary>
    public Database DB
    {
        get
        {
            var db = new Database();
            // Starts from the connection's own database name, which an Initial Catalog part then
            // overrides.
            db.DatabaseName = connectionValue.Database;
            string connectionString = connectionValue.ConnectionString;
            // The VB string comparison treats null like an empty string, so either one skips
            // parsing and leaves only the database name set.
            if (!(Operators.CompareString(connectionString, "", false) == 0))
            {
                int _PosDatabaseName = connectionString.IndexOf(";Initial Catalog=");
                int _PosProxy = connectionString.IndexOf(";Proxy=");
                int _Posuser = connectionString.IndexOf(";User ID=");
                int _Pospass = connectionString.IndexOf(";Password=");
                int _PosIntegrated = connectionString.IndexOf(";Integrated Security=");
                {
                    var withBlock = db;
                    int leftLength = NextPartPos("Data Source=".Length, connectionString.Length, _PosDatabaseName, _PosProxy, _Posuser, _Pospass, _PosIntegrated) - "Data Source=".Length;
                    withBlock.Server = connectionString.Substring("Data Source=".Length, leftLength);
                    if (_PosDatabaseName > -1)
                    {
                        int DatabaseNameLEN = NextPartPos(_PosDatabaseName + ";Initial Catalog=".Length, connectionString.Length, _PosProxy, _Posuser, _Pospass, _PosIntegrated) - (_PosDatabaseName + ";Initial Catalog=".Length);
                        withBlock.DatabaseName = connectionString.Substring(_PosDatabaseName + ";Initial Catalog=".Length, DatabaseNameLEN);
                    }

                    if (_Posuser > -1)
                    {
                        // User ID and Password values end only at Initial Catalog, Proxy, the
                        // other credential key or the string end.
                        int usernameLen = NextPartPos(_Posuser + ";User ID=".Length, connectionString.Length, _PosDatabaseName, _PosProxy, _Pospass) - (_Posuser + ";User ID=".Length);
                        withBlock.Username = connectionString.Substring(_Posuser + ";User ID=".Length, usernameLen);
                    }

                    if (_Pospass > -1)
                    {
                        int contentLen2 = NextPartPos(_Pospass + ";Password=".Length, connectionString.Length, _PosDatabaseName, _PosProxy, _Posuser) - (_Pospass + ";Password=".Length);
                        withBlock.Password = connectionString.Substring(_Pospass + ";Password=".Length, contentLen2);
                    }

                    if (_PosProxy > -1)
                    {
                        // Proxy takes the rest of the string, so any key written after it becomes
                        // part of the proxy address.
                        withBlock.Proxy = connectionString.Substring(_PosProxy + ";Proxy=".Length);
                    }
                }
            }

            return db;
        }
    }

    /// <summary>
    /// Returns the smallest position at or after start, or length if none qualifies. Absent keys
    /// (-1) fall below start and are ignored. For start 12, length 60 and positions 25, -1, 40 the
    /// result is 25.
    /// </summary>
    private static int NextPartPos(int start, int length, params int[] positions)
    {
        int end = length;
        foreach (int pos in positions)
        {
            if (pos >= start && pos < end)
            {
                end = pos;
            }
        }

        return end;
    }


    public override object ExecuteScalar()
    {
        try
        {
            InstatiateClient();

            client.DefaultRequestHeaders.Accept.Add(new System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"));
            var command = new
            {
                query = commandTextValue,
                parameters = ParametersService,
                db = DB,
            };
            var stringContent = new StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(command).ToString(), System.Text.Encoding.UTF8, "application/json");
            var responsesMsg = client.PostAsync("api/database/ExecuteScalar", stringContent).Result;

            object result = null;
            if (responsesMsg.IsSuccessStatusCode)
            {
                // Returns whatever Json.NET makes of the body: a long or double for a JSON number,
                // a string for text, null for JSON null. Callers needing an int must convert the
                // result.
                result = Newtonsoft.Json.JsonConvert.DeserializeObject(responsesMsg.Content.ReadAsStringAsync().Result);
            }
            else
            {
                throw new LorsaTro.Data.DatabaseNotAccessibleException(DB.Server, DB.DatabaseName, false, null);
            }

            return result;
        }
        catch (Exception ex)
        {
            throw new LorsaTro.Data.DatabaseNotAccessibleException(DB.Server, DB.DatabaseName, false, ex);
        }
    }

    public override void Prepare()
    {
    }

    public override UpdateRowSource UpdatedRowSource
    {
        get
        {
            return UpdateRowSource.None;
        }

        set
        {
        }
    }
}
}
