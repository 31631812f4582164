// Stand-in for the master-data database object of newer hosts (BRAROZO.X4D.CAT.DCat2.Database): the host's CATDatabase,
// which also holds the compiled dump (its base directory) loaded as a DataSet that it owns and shares with its callers.
using Zendelor.DCat.Interop;

namespace BRAROZO.X4D.CAT.DCat2
{
    public class Database : DatabaseClass
    {
        private BRAROZO.X4D.CAT.Database.DataSet dataSet;

        /// <summary>The dump of GetBaseDirectory, loaded on first use.</summary>
        public BRAROZO.X4D.CAT.Database.DataSet DataSet
        {
            get
            {
                if (dataSet == null)
                {
                    if (Apply("GetBaseDirectory", null) != 0) throw new System.InvalidOperationException("GetBaseDirectory failed: " + Result);
                    var ds = new BRAROZO.X4D.CAT.Database.DataSet();
                    ds.LoadFromDirectory(Result);
                    dataSet = ds;
                }
                return dataSet;
            }
        }
    }
}
