// Stand-in for System.Data.OracleClient: no Oracle server or client can be had here. Only the members that
// Excel (DataAccess, Form1) calls, handing on to PostgreSQL on this machine through Npgsql.
// "Data Source" names the PostgreSQL database on localhost; User ID and Password go through.
// The SQL is handed on as it is, but for Oracle's (+) outer-join marks, which become LEFT JOINs.
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Npgsql;

namespace System.Data.OracleClient
{
    public class OracleConnection
    {
        internal readonly NpgsqlConnection Npgsql;

        public OracleConnection(string connectionString)
        {
            DbConnectionStringBuilder given = new DbConnectionStringBuilder { ConnectionString = connectionString };
            NpgsqlConnectionStringBuilder builder = new NpgsqlConnectionStringBuilder();
            builder.Host = "localhost";
            builder.Database = (string)given["Data Source"];
            builder.Username = (string)given["User ID"];
            builder.Password = (string)given["Password"];
            Npgsql = new NpgsqlConnection(builder.ConnectionString);
        }

        public ConnectionState State
        {
            get { return Npgsql.State; }
        }

        public void Open()
        {
            Npgsql.Open();
        }

        public void Close()
        {
            Npgsql.Close();
        }
    }

    public class OracleCommand
    {
        private readonly string commandText;

        public OracleCommand(string commandText, OracleConnection connection)
        {
            this.commandText = commandText;
            Connection = connection;
        }

        public OracleConnection Connection { get; set; }

        internal NpgsqlCommand ToNpgsql()
        {
            return new NpgsqlCommand(OracleSql.ToPostgres(commandText), Connection.Npgsql);
        }

        public int ExecuteNonQuery()
        {
            using (NpgsqlCommand command = ToNpgsql())
                return command.ExecuteNonQuery();
        }

        public object ExecuteScalar()
        {
            using (NpgsqlCommand command = ToNpgsql())
                return command.ExecuteScalar();
        }

        public OracleDataReader ExecuteReader()
        {
            return ExecuteReader(CommandBehavior.Default);
        }

        // The rows are not kept: the reader says only whether there were any, and leaves the connection free,
        // or with CommandBehavior.CloseConnection closed.
        public OracleDataReader ExecuteReader(CommandBehavior behavior)
        {
            using (NpgsqlCommand command = ToNpgsql())
            using (NpgsqlDataReader reader = command.ExecuteReader(behavior))
                return new OracleDataReader(reader.HasRows);
        }
    }

    public class OracleDataReader
    {
        internal OracleDataReader(bool hasRows)
        {
            HasRows = hasRows;
        }

        public bool HasRows { get; private set; }
    }

    public class OracleDataAdapter
    {
        private readonly NpgsqlDataAdapter adapter;

        public OracleDataAdapter(string selectCommandText, OracleConnection connection)
        {
            SelectCommand = new OracleCommand(selectCommandText, connection);
            adapter = new NpgsqlDataAdapter(SelectCommand.ToNpgsql());
        }

        public OracleCommand SelectCommand { get; private set; }

        public int Fill(DataSet dataSet, string srcTable)
        {
            return adapter.Fill(dataSet, srcTable);
        }
    }

    internal static class OracleSql
    {
        // Rewrites "from a x, b y ... where ... and y.col(+) = x.col" as "from a x cross join ... left join b y on ...":
        // each table whose columns carry (+) is joined on the conditions that carry its mark.
        public static string ToPostgres(string sql)
        {
            if (!sql.Contains("(+)"))
                return sql;
            string mask = Mask(sql);
            Match from = Regex.Match(mask, @"\bfrom\b", RegexOptions.IgnoreCase);
            Match where = Regex.Match(mask, @"\bwhere\b", RegexOptions.IgnoreCase);
            Match end = Regex.Match(mask.Substring(where.Index), @"\b(group\s+by|having|order\s+by)\b|$", RegexOptions.IgnoreCase);
            int fromEnd = from.Index + from.Length, whereEnd = where.Index + where.Length, whereStop = where.Index + end.Index;

            List<string> tables = Split(sql, mask, fromEnd, where.Index, ",");
            List<string> conditions = Split(sql, mask, whereEnd, whereStop, @"\band\b");
            Dictionary<string, List<string>> joins = new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase);
            foreach (string condition in conditions.Where(c => c.Contains("(+)")).ToList())
            {
                string alias = Regex.Match(condition, @"(\w+)\s*\.\s*\w+\s*\(\+\)").Groups[1].Value;
                if (!joins.ContainsKey(alias))
                    joins[alias] = new List<string>();
                joins[alias].Add(condition.Replace("(+)", ""));
                conditions.Remove(condition);
            }

            StringBuilder text = new StringBuilder(sql.Substring(0, fromEnd));
            text.Append(" ").Append(string.Join(" cross join ", tables.Where(t => !joins.ContainsKey(Alias(t)))));
            foreach (string table in tables.Where(t => joins.ContainsKey(Alias(t))))
                text.Append(" left join ").Append(table).Append(" on ").Append(string.Join(" and ", joins[Alias(table)]));
            if (conditions.Count > 0)
                text.Append(" where ").Append(string.Join(" and ", conditions));
            return text.Append(" ").Append(sql.Substring(whereStop)).ToString();
        }

        private static string Alias(string table)
        {
            return Regex.Match(table, @"(\w+)$").Value;
        }

        // Parts of sql[start, stop) between separators that stand outside quotes and brackets.
        private static List<string> Split(string sql, string mask, int start, int stop, string separator)
        {
            List<string> parts = new List<string>();
            int next = start;
            foreach (Match m in Regex.Matches(mask.Substring(start, stop - start), separator, RegexOptions.IgnoreCase))
            {
                parts.Add(sql.Substring(next, start + m.Index - next).Trim());
                next = start + m.Index + m.Length;
            }
            parts.Add(sql.Substring(next, stop - next).Trim());
            return parts;
        }

        // The sql with every character inside quotes or brackets blanked out, so that its own keywords stand alone.
        private static string Mask(string sql)
        {
            StringBuilder mask = new StringBuilder(sql.Length);
            bool quoted = false;
            int depth = 0;
            foreach (char c in sql)
            {
                if (c == '\'')
                    quoted = !quoted;
                else if (!quoted && c == '(')
                    depth++;
                mask.Append(quoted || depth > 0 || c == '\'' ? '_' : c);
                if (!quoted && c == ')')
                    depth--;
            }
            return mask.ToString();
        }
    }
}
