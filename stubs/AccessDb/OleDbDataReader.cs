// Stand-in for the Access database engine (System.Data.OleDb names, over SQLite), written from this project's calls.
// Compiled into the part that uses it; this type wins over the one of the same name in System.Data.
using System;
using System.Collections.Generic;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    // Holds the rows the command read; Read moves to the next one.
    internal class OleDbDataReader
    {
        private readonly List<object[]> rows;
        private int current = -1;

        internal OleDbDataReader(List<object[]> rows)
        {
            this.rows = rows;
        }

        public bool HasRows
        {
            get { return rows.Count > 0; }
        }

        public bool Read()
        {
            current++;
            return current < rows.Count;
        }

        public object GetValue(int ordinal)
        {
            return rows[current][ordinal];
        }

        // A value as the Access engine gives it. Access has no 64-bit integer: a Long Integer column,
        // COUNT(...) and MAX(...) of one come back as Int32. A Date/Time column comes back as DateTime,
        // also where the date was written as text (read in the current culture, as Access does).
        internal static object AccessValue(SqliteDataReader r, int i)
        {
            if (r.IsDBNull(i))
                return DBNull.Value;
            string declared = r.GetDataTypeName(i) ?? "";
            if (declared.StartsWith("DATE", StringComparison.OrdinalIgnoreCase))
                return DateTime.Parse(r.GetString(i));
            object v = r.GetValue(i);
            if (v is long)
                return checked((int)(long)v);
            return v;
        }
    }
}
