// Stand-in for SmoLiteApi (a light SQL Server Management Objects): a Server connects to the
// instance named in its ConnectionContext; a Database runs a script on that connection, one batch
// per GO line, as SQL Server Management Studio does. The scripts are the program's own files.
using System.Data.SqlClient;
using System.Text.RegularExpressions;

namespace SmoLiteApi
{
    public class ServerConnection
    {
        /// <summary>The SQL Server instance, such as "(localdb)\MSSQLLocalDB".</summary>
        public string ServerInstance { get; set; }

        public SqlConnection SqlConnection { get; private set; }

        /// <summary>Opens a Windows-authenticated connection to ServerInstance.</summary>
        public void Connect()
        {
            var builder = new SqlConnectionStringBuilder { DataSource = ServerInstance, IntegratedSecurity = true };
            SqlConnection = new SqlConnection(builder.ConnectionString);
            SqlConnection.Open();
        }
    }

    public class Server
    {
        public ServerConnection ConnectionContext { get; } = new ServerConnection();
    }

    public class Database
    {
        private static readonly Regex BatchSeparator = new Regex(@"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase);
        private readonly Server _server;

        public Database(Server server, string name)
        {
            _server = server;
            Name = name;
        }

        public string Name { get; }

        /// <summary>Runs each GO-separated batch of the script in this database, in order.</summary>
        public void ExecuteNonQuery(string sqlCommand)
        {
            var connection = _server.ConnectionContext.SqlConnection;
            connection.ChangeDatabase(Name);
            foreach (var batch in BatchSeparator.Split(sqlCommand))
            {
                if (string.IsNullOrWhiteSpace(batch)) continue;
                using (var command = new SqlCommand(batch, connection))
                {
                    command.ExecuteNonQuery();
                }
            }
        }
    }
}
