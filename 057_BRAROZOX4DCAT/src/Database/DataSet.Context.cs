using System.Collections.Generic;

namespace BRAROZO.X4D.CAT.Database
{
    public partial class DataSet
    {
        /// <summary>
        /// Loads the master data of a dump file (as the context engine calls it for "mapping.db"):
        /// the dump is the folder the file lies in; the tables are those the dump holds.
        /// </summary>
        public void LoadFromFile(string sFile, IEnumerable<string> tableNames)
        {
            Load(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(sFile)));
        }
    }
}
