// Stand-in for the Access database engine (System.Data.OleDb names, over SQLite), written from this project's calls.
// Compiled into the part that uses it; this type wins over the one of the same name in System.Data.
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    internal class OleDbCommand
    {
        public string CommandText;
        public OleDbConnection Connection;
        public readonly OleDbParameterCollection Parameters = new OleDbParameterCollection();

        public OleDbCommand(string cmdText, OleDbConnection connection)
        {
            CommandText = cmdText;
            Connection = connection;
        }

        public int ExecuteNonQuery()
        {
            using (SqliteCommand cmd = Prepare("ExecuteNonQuery"))
                return cmd.ExecuteNonQuery();
        }

        // First column of the first row; null when there is no row, DBNull when the value is empty.
        public object ExecuteScalar()
        {
            using (SqliteCommand cmd = Prepare("ExecuteScalar"))
            using (SqliteDataReader r = cmd.ExecuteReader())
                return r.Read() ? OleDbDataReader.AccessValue(r, 0) : null;
        }

        // All rows are read at once, so the statement is finished before the caller writes again.
        public OleDbDataReader ExecuteReader()
        {
            List<object[]> rows = new List<object[]>();
            using (SqliteCommand cmd = Prepare("ExecuteReader"))
            using (SqliteDataReader r = cmd.ExecuteReader())
            {
                while (r.Read())
                {
                    object[] row = new object[r.FieldCount];
                    for (int i = 0; i < row.Length; i++)
                        row[i] = OleDbDataReader.AccessValue(r, i);
                    rows.Add(row);
                }
            }
            return new OleDbDataReader(rows);
        }

        private SqliteCommand Prepare(string method)
        {
            if (Connection == null || Connection.State != ConnectionState.Open)
                throw new InvalidOperationException(method + " requires an open and available Connection.");
            int placeholders;
            string sql = ToSqlite(CommandText, out placeholders);
            if (Parameters.Items.Count < placeholders)
                throw new InvalidOperationException("No value given for one or more required parameters.");
            SqliteCommand cmd = Connection.Sqlite.CreateCommand();
            cmd.CommandText = sql;
            foreach (OleDbParameter p in Parameters.Items)
            {
                SqliteParameter sp = cmd.CreateParameter();
                sp.Value = p.Value ?? DBNull.Value;
                cmd.Parameters.Add(sp);
            }
            return cmd;
        }

        // Access SQL to SQLite: each ? or @name outside a string literal becomes a positional ?, and
        // "DELETE * FROM" loses its "*". [Bracketed] names are read by SQLite as they are.
        private static string ToSqlite(string sql, out int placeholders)
        {
            StringBuilder sb = new StringBuilder();
            bool inString = false;
            placeholders = 0;
            for (int i = 0; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '\'')
                    inString = !inString;
                else if (!inString && c == '?')
                    placeholders++;
                else if (!inString && c == '@' && i + 1 < sql.Length && (char.IsLetter(sql[i + 1]) || sql[i + 1] == '_'))
                {
                    while (i + 1 < sql.Length && (char.IsLetterOrDigit(sql[i + 1]) || sql[i + 1] == '_'))
                        i++;
                    placeholders++;
                    c = '?';
                }
                sb.Append(c);
            }
            return Regex.Replace(sb.ToString(), @"^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase);
        }
    }
}
