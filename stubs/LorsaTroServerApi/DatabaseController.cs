// Stands in for the remote web API that the LorsaTro.Server provider (part 003) sends its SQL to:
// the database actions. A request is {"query": ..., "parameters": [{"ParameterName", "DbType",
// "Value", ...}], "db": {"DatabaseName", "Server", "Username", "Password", "Proxy"}}; the query
// runs with its parameters on the SQLite file named by db.DatabaseName.
using System;
using System.Data;
using System.Data.SQLite;
using System.IO;
using Newtonsoft.Json.Linq;

namespace LorsaTroServerApi
{
    public class DatabaseController
    {
        private readonly string dataDirectory;

        public DatabaseController(string dataDirectory)
        {
            this.dataDirectory = dataDirectory;
        }

        /// <summary>
        /// Runs one action ("ExecuteNonQuery", "ExecuteScalar" or "ExecuteReader") and gives the
        /// JSON answer: the number of rows changed, the first value, or an array of rows (one
        /// object per row, column name to value). Null for an unknown action.
        /// </summary>
        public string Execute(string action, string requestBody)
        {
            JObject request = JObject.Parse(requestBody);
            string query = (string)request["query"];
            var parameters = request["parameters"] as JArray;
            var db = request["db"] as JObject;
            string databaseName = db == null ? null : (string)db["DatabaseName"];

            using (var connection = Open(databaseName))
            using (var command = connection.CreateCommand())
            {
                // the program's connection test (039 AddConnectWebServices) sends "TEST": the database is reached, nothing runs
                if (string.Equals(query, "TEST", StringComparison.OrdinalIgnoreCase))
                {
                    return "0";
                }

                command.CommandText = query;
                if (parameters != null)
                {
                    foreach (JObject parameter in parameters)
                    {
                        command.Parameters.Add(ToParameter(parameter));
                    }
                }

                switch (action.ToLowerInvariant())
                {
                    case "executenonquery":
                        return new JValue(command.ExecuteNonQuery()).ToString(Newtonsoft.Json.Formatting.None);

                    case "executescalar":
                        return ToToken(command.ExecuteScalar()).ToString(Newtonsoft.Json.Formatting.None);

                    case "executereader":
                        var rows = new JArray();
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var row = new JObject();
                                for (int i = 0; i < reader.FieldCount; i++)
                                {
                                    row[reader.GetName(i)] = ToToken(reader.IsDBNull(i) ? null : reader.GetValue(i));
                                }

                                rows.Add(row);
                            }
                        }

                        return rows.ToString(Newtonsoft.Json.Formatting.None);

                    default:
                        return null;
                }
            }
        }

        /// <summary>
        /// The SQLite file of a database name: the name without any folder, in the data
        /// directory, with ".db" added when the name has no extension. Made when missing.
        /// </summary>
        public string DatabaseFile(string databaseName)
        {
            if (string.IsNullOrWhiteSpace(databaseName))
            {
                throw new ArgumentException("The request names no database.");
            }

            string fileName = Path.GetFileName(databaseName.Trim());
            if (!Path.HasExtension(fileName))
            {
                fileName += ".db";
            }

            return Path.Combine(dataDirectory, fileName);
        }

        private SQLiteConnection Open(string databaseName)
        {
            var builder = new SQLiteConnectionStringBuilder();
            builder.DataSource = DatabaseFile(databaseName);
            var connection = new SQLiteConnection(builder.ConnectionString);
            connection.Open();
            return connection;
        }

        private static SQLiteParameter ToParameter(JObject parameter)
        {
            string name = (string)parameter["ParameterName"] ?? "";
            if (name.Length > 0 && "@:$".IndexOf(name[0]) == -1)
            {
                name = "@" + name;
            }

            JToken token = parameter["Value"];
            object value;
            if (token == null || token.Type == JTokenType.Null)
            {
                value = DBNull.Value;
            }
            else if (token.Type == JTokenType.String && parameter["DbType"] != null && (DbType)(int)parameter["DbType"] == DbType.Binary)
            {
                // The provider sends binary values as base64 strings.
                value = Convert.FromBase64String((string)token);
            }
            else if (token is JValue)
            {
                value = ((JValue)token).Value;
            }
            else
            {
                value = token.ToString(Newtonsoft.Json.Formatting.None);
            }

            return new SQLiteParameter(name, value);
        }

        private static JToken ToToken(object value)
        {
            if (value == null || value is DBNull)
            {
                return JValue.CreateNull();
            }

            return JToken.FromObject(value);
        }
    }
}
