// Stand-in for the Access database engine (System.Data.OleDb names, over SQLite), written from this project's calls.
// Compiled into the part that uses it; these types win over the ones of the same name in System.Data.
using System;
using System.Collections.Generic;

namespace System.Data.OleDb
{
    internal class OleDbParameter
    {
        public object Value;
    }

    // Parameters are bound by position, in the order they were added; their names are not used.
    internal class OleDbParameterCollection
    {
        internal readonly List<OleDbParameter> Items = new List<OleDbParameter>();

        public OleDbParameter AddWithValue(string parameterName, object value)
        {
            OleDbParameter p = new OleDbParameter();
            p.Value = value;
            Items.Add(p);
            return p;
        }

        public void Clear()
        {
            Items.Clear();
        }
    }
}
