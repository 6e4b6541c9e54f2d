// Stand-in for the Access database engine (System.Data.OleDb names, over SQLite), written from this project's calls.
// Compiled into the part that uses it; this type wins over the one of the same name in System.Data.
using System;
using System.IO;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    // A connection to one database file. From the connection string only Data Source (the file path) is
    // used; Provider and any other key are ignored.
    internal class OleDbConnection
    {
        private string connectionString = "";
        internal SqliteConnection Sqlite;

        public string ConnectionString
        {
            get { return connectionString; }
            set
            {
                // As with the Access engine, the string cannot be changed while the connection is open.
                if (State != ConnectionState.Closed)
                    throw new InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.");
                connectionString = value ?? "";
            }
        }

        public ConnectionState State
        {
            get { return Sqlite == null ? ConnectionState.Closed : ConnectionState.Open; }
        }

        public void Open()
        {
            if (State != ConnectionState.Closed)
                throw new InvalidOperationException("The connection is already open.");
            string path = DataSource();
            // The Access engine does not make a new database on open: a missing file is an error.
            if (!File.Exists(path))
                throw new FileNotFoundException("Could not find file '" + path + "'.", path);
            SqliteConnection c = new SqliteConnection("Data Source=" + path);
            c.Open();
            Sqlite = c;
        }

        public void Close()
        {
            if (Sqlite != null)
            {
                Sqlite.Close();
                Sqlite.Dispose();
                Sqlite = null;
            }
        }

        private string DataSource()
        {
            foreach (string part in connectionString.Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq > 0 && string.Equals(part.Substring(0, eq).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase))
                    return part.Substring(eq + 1).Trim();
            }
            throw new InvalidOperationException("The connection string has no Data Source.");
        }
    }
}
