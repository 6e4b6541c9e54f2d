// Stand-in for the Access application (Microsoft.Office.Interop.Access), written from this project's calls.
// Compiled into the part that uses it. It logs what it is asked to open and keeps nothing else.
using System;

namespace Microsoft.Office.Interop.Access
{
    internal enum AcFormView { acNormal = 0 }

    internal enum AcFormOpenDataMode { acFormEdit = 1 }

    internal enum AcWindowMode { acWindowNormal = 0 }

    internal interface Application
    {
        DoCmd DoCmd { get; }
        void OpenCurrentDatabase(string filepath, bool Exclusive, string bstrPassword);
    }

    internal class ApplicationClass : Application
    {
        private readonly DoCmd doCmd = new DoCmd();

        public DoCmd DoCmd
        {
            get { return doCmd; }
        }

        public void OpenCurrentDatabase(string filepath, bool Exclusive, string bstrPassword)
        {
            Console.WriteLine("Access: open database " + filepath);
        }
    }

    internal class DoCmd
    {
        public void OpenForm(object FormName, AcFormView View, object FilterName, object WhereCondition, AcFormOpenDataMode DataMode, AcWindowMode WindowMode, object OpenArgs)
        {
            Console.WriteLine("Access: open form " + FormName);
        }
    }
}
