// Stand-in for Microsoft.ApplicationBlocks.Data.SqlHelper: runs the parts' SQL on MariaDB through
// MySqlConnector. A procedure name with values becomes CALL name(?, ?, ...) with the values in order;
// CommandType.Text runs the SQL as given, with its SqlParameters passed by name. SQL Server's constructs in
// SQL text are made MariaDB's (TransactSql).
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using MySqlConnector;

namespace Microsoft.ApplicationBlocks.Data
{
    public sealed class SqlHelper
    {
        private SqlHelper() { }

        private static MySqlCommand Command(MySqlConnection connection, CommandType commandType, string commandText, SqlParameter[] parameters)
        {
            MySqlCommand command = new MySqlCommand(commandType == CommandType.Text ? TransactSql.ToMariaDb(commandText) : commandText, connection);
            command.CommandType = CommandType.Text;
            // A procedure run this way gets its SqlParameters as CALL arguments in array order, so
            // their order must match the procedure's; SQL Server's SqlClient binds a stored
            // procedure's parameters by name, and there order does not matter.
            if (commandType == CommandType.StoredProcedure)
                command.CommandText = "CALL " + commandText + "(" + string.Join(", ", Array.ConvertAll(parameters ?? new SqlParameter[0], p => "@" + p.ParameterName.TrimStart('@'))) + ")";
            foreach (SqlParameter p in parameters ?? new SqlParameter[0])
                command.Parameters.AddWithValue("@" + p.ParameterName.TrimStart('@'), p.Value ?? DBNull.Value);
            return command;
        }

        /// <summary>
        /// Values go into the CALL by position, and nothing here compares their count with the
        /// procedure's parameters. The real SqlHelper derives the parameters and throws
        /// ArgumentException when the counts differ. It also throws ArgumentNullException for a
        /// null spName, which this stub first reaches at spName.Length.
        /// </summary>
        private static MySqlCommand Procedure(MySqlConnection connection, string spName, object[] values)
        {
            values = values ?? new object[0];
            if (spName.Length > 64) spName = spName.Substring(0, 64); // MariaDB's names have at most 64 characters
            string[] marks = new string[values.Length];
            for (int i = 0; i < marks.Length; i++) marks[i] = "?";
            MySqlCommand command = new MySqlCommand("CALL " + spName + "(" + string.Join(", ", marks) + ")", connection);
            string[] names = ParameterNames(connection, spName);
            for (int i = 0; i < values.Length; i++)
            {
                object value = values[i];
                // a procedure's SQL parameter carries SQL text that the procedure runs: it is SQL Server's, made MariaDB's here
                if (value is string && i < names.Length && names[i].Equals("SQL", StringComparison.OrdinalIgnoreCase)) value = TransactSql.ToMariaDb((string)value);
                command.Parameters.Add(new MySqlParameter { Value = value is System.Data.SqlTypes.INullable && ((System.Data.SqlTypes.INullable)value).IsNull ? DBNull.Value
                    : value is System.Data.SqlTypes.SqlDateTime ? ((System.Data.SqlTypes.SqlDateTime)value).Value : value ?? DBNull.Value });
            }
            return command;
        }

        private static readonly System.Collections.Concurrent.ConcurrentDictionary<string, string[]> parameterNames = new System.Collections.Concurrent.ConcurrentDictionary<string, string[]>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The names of a procedure's parameters in order (parameter discovery), without the p_ prefix.</summary>
        private static string[] ParameterNames(MySqlConnection connection, string spName)
        {
            return parameterNames.GetOrAdd(connection.Database + "." + spName, key =>
            {
                var names = new System.Collections.Generic.List<string>();
                MySqlCommand query = new MySqlCommand("SELECT PARAMETER_NAME FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @name AND ORDINAL_POSITION > 0 ORDER BY ORDINAL_POSITION", connection);
                query.Parameters.AddWithValue("@name", spName.Substring(spName.LastIndexOf('.') + 1));
                using (MySqlDataReader r = query.ExecuteReader())
                    while (r.Read()) names.Add(Regex.Replace(r.GetString(0), "^p_", "", RegexOptions.IgnoreCase));
                return names.ToArray();
            });
        }

        private static MySqlConnection Open(string connectionString)
        {
            MySqlConnection connection = new MySqlConnection(connectionString);
            connection.Open();
            return connection;
        }

        private static DataSet Fill(MySqlCommand command)
        {
            DataSet ds = new DataSet();
            using (MySqlDataReader reader = command.ExecuteReader())
            {
                do
                {
                    DataTable table = new DataTable("Table" + (ds.Tables.Count == 0 ? "" : ds.Tables.Count.ToString()));
                    table.Load(reader);
                    ds.Tables.Add(table);
                } while (!reader.IsClosed && reader.NextResult());
            }
            return ds;
        }

        public static DataSet ExecuteDataset(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            using (MySqlConnection c = Open(connectionString)) return Fill(Command(c, commandType, commandText, commandParameters));
        }

        public static DataSet ExecuteDataset(string connectionString, string spName, params object[] parameterValues)
        {
            using (MySqlConnection c = Open(connectionString)) return Fill(Procedure(c, spName, parameterValues));
        }

        public static IDataReader ExecuteReader(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            return Command(Open(connectionString), commandType, commandText, commandParameters).ExecuteReader(CommandBehavior.CloseConnection);
        }

        public static IDataReader ExecuteReader(string connectionString, string spName, params object[] parameterValues)
        {
            return Procedure(Open(connectionString), spName, parameterValues).ExecuteReader(CommandBehavior.CloseConnection);
        }

        public static int ExecuteNonQuery(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            using (MySqlConnection c = Open(connectionString)) return Command(c, commandType, commandText, commandParameters).ExecuteNonQuery();
        }

        public static int ExecuteNonQuery(string connectionString, string spName, params object[] parameterValues)
        {
            using (MySqlConnection c = Open(connectionString)) return Procedure(c, spName, parameterValues).ExecuteNonQuery();
        }

        public static object ExecuteScalar(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            using (MySqlConnection c = Open(connectionString)) return Command(c, commandType, commandText, commandParameters).ExecuteScalar();
        }

        public static object ExecuteScalar(string connectionString, string spName, params object[] parameterValues)
        {
            using (MySqlConnection c = Open(connectionString)) return Procedure(c, spName, parameterValues).ExecuteScalar();
        }
    }
}
