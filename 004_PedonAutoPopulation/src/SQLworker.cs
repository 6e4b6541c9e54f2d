using System;
using System.Collections;
using System.Data.OleDb;

namespace PedonAutoPopulation
{
    /// <summary>
    /// Reads and writes one row of a Pedon PC table. The keys of the Hashtable are the column names;
    /// the values go into the SQL as parameters. The where text is the caller's ("WHERE ...").
    /// Every method returns false when its statement fails or touches no row.
    /// </summary>
    internal class SQLworker
    {
        private OleDbConnection conn;

        public SQLworker(OleDbConnection connection)
        {
            conn = connection;
        }

        // Fills the value of every key from the first row found.
        public bool QuerySingleRow(ref Hashtable row, string table, string where)
        {
            ArrayList cols = new ArrayList(row.Keys);
            try
            {
                OleDbCommand comm = new OleDbCommand("SELECT " + Join(cols, "") + " FROM " + table + " " + where, conn);
                OleDbDataReader reader = comm.ExecuteReader();
                if (!reader.Read())
                    return false;
                for (int i = 0; i < cols.Count; i++)
                    row[cols[i]] = reader.GetValue(i);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public bool Insert(ref Hashtable row, string table)
        {
            ArrayList cols = new ArrayList(row.Keys);
            string marks = "?";
            for (int i = 1; i < cols.Count; i++)
                marks += ", ?";
            return Execute("INSERT INTO " + table + " (" + Join(cols, "") + ") VALUES (" + marks + ")", row, cols);
        }

        public bool Update(ref Hashtable row, string table, string where)
        {
            ArrayList cols = new ArrayList(row.Keys);
            return Execute("UPDATE " + table + " SET " + Join(cols, " = ?") + " " + where, row, cols);
        }

        // Like Update, but only the columns that are empty in the stored row are written.
        public bool UpdateReadOnly(ref Hashtable row, string table, string where)
        {
            Hashtable stored = new Hashtable();
            foreach (object key in row.Keys)
                stored.Add(key, null);
            if (!QuerySingleRow(ref stored, table, where))
                return false;
            Hashtable empty = new Hashtable();
            foreach (object key in row.Keys)
                if (stored[key].ToString() == "")
                    empty.Add(key, row[key]);
            return empty.Count == 0 || Update(ref empty, table, where);
        }

        private static string Join(ArrayList cols, string suffix)
        {
            string text = "";
            foreach (object col in cols)
                text += (text == "" ? "" : ", ") + col + suffix;
            return text;
        }

        private bool Execute(string sql, Hashtable row, ArrayList cols)
        {
            try
            {
                OleDbCommand comm = new OleDbCommand(sql, conn);
                foreach (object col in cols)
                    comm.Parameters.AddWithValue("@" + col, row[col] ?? DBNull.Value);
                return comm.ExecuteNonQuery() > 0;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
