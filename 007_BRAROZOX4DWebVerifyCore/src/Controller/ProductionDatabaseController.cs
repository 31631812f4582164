using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.WebVerify.Core.Controller
{
    public class ProductionDatabaseController
    {
        #region Fields

        // keys start with this constant
        private static string Edit = "Edit_";
        private static string Idle = "Idle_";
        private static string KeyCount = "KeyCount_";

        // actually VerifyController
        private VerifyController _verifyController;

        #endregion

        #region Inner classes

        // we create instances of this class from incoming data and write it into DCore later
        private class PDBField
        {
            public PDBField(string name)
            {
                Name = name;
            }

            // name of the field node, can contain subnode separator "_" if it has subnodes
            public string Name { get; private set; }
            public int EditTime { get; set; }
            public int IdleTime { get; set; }
            public int KeyCount { get; set; }
        }
        #endregion

        #region Constructor
        public ProductionDatabaseController(VerifyController verifyController)
        {
            _verifyController = verifyController;
        }
        #endregion

        #region methods

        // create our PDBField
        private void createPDBField(string prefix, string key, string val, Dictionary<string, PDBField> pdbFields)
        {
            // Keys look like prefix plus field name, for example "Edit_Total". Every call runs all
            // three prefixes, and only the matching one acts. A value that is not an integer
            // throws here, and the catch in SaveStatistic then abandons the whole save.
            int value = 0;
            // if key starts with the right prefix..
            if (key.StartsWith(prefix))
            {
                // ..make the fieldname from the remaining string..
                string fieldName = key.Substring(prefix.Length);
                // ..and convert value to integer..
                value = Int32.Parse(val);

                PDBField field;
                // ..check if we already added that field..
                if (!pdbFields.TryGetValue(fieldName, out field))
                {
                    // ..if not, create it..
                    field = new PDBField(fieldName);
                }
                // ..and assign specific values depending on prefix
                if (prefix == KeyCount)
                {
                    field.KeyCount += value;
                    Logger.Instance.LogDebug("createPDBField, key count found " + value);
                }
                else if (prefix == Edit)
                {
                    field.EditTime += value;
                    Logger.Instance.LogDebug("createPDBField, edit found " + value);
                }
                else if (prefix == Idle)
                {
                    field.IdleTime += value;
                    Logger.Instance.LogDebug("createPDBField, idle found " + value);
                }
                // Entries for one field under different prefixes merge into one PDBField, and
                // repeated keys add up. Example: Edit_Total=5, Idle_Total=3, KeyCount_Total=0 give
                // EditTime 5, IdleTime 3, KeyCount 0.
                pdbFields[fieldName] = field;
            }
        }

        // this method is called from the outside
        public void SaveStatistic(Dictionary<string, string> statisticData)
        {
            // in ocv the same lines are done without these platform commands
            // but leaving them out here crashed - in OCV execution is done somewhere else.
            _verifyController.Platform.Invoke(
                () =>
                {
                    try
                    {

                        // Statistics that arrive with no current document are dropped without any
                        // report.
                        if (_verifyController.CurrentDocument != null)
                        {
                            // create a table of KeyHolders
                            Dictionary<string, PDBField> pdbFields = new Dictionary<string, PDBField>();
                            foreach (KeyValuePair<string, string> data in statisticData)
                            {
                                createPDBField(Edit, data.Key, data.Value, pdbFields);
                                createPDBField(Idle, data.Key, data.Value, pdbFields);
                                createPDBField(KeyCount, data.Key, data.Value, pdbFields);
                            }

                            // let KeyHolders write their data into dcore
                            if (pdbFields.Count > 0)
                            {
                                Logger.Instance.LogDebug("SaveStatistic: " + pdbFields.Count + " fields found");
                                SuperDoc doc = _verifyController.CurrentDocument.SuperDoc;
                                Document d = (Document)doc.ClassData;
                                RID res = d.Result;

                                // this is just to report docuIdleTime to DCore
                                int docEditTime = 0;
                                int docIdleTime = 0;
                                // this is to set edited
                                bool docEdited = false;

                                foreach (PDBField data in pdbFields.Values)
                                {
                                    // The document counts as edited as soon as any field has at
                                    // least one key stroke. Edit and idle totals sum over all
                                    // fields.
                                    if (data.KeyCount > 0) { docEdited = true; }
                                    docEditTime += data.EditTime;
                                    docIdleTime += data.IdleTime;
                                    // check if the name contains subnode separator underscore..
                                    string[] subFieldNames = data.Name.Split(new string[] { "_" }, StringSplitOptions.RemoveEmptyEntries);
                                    // A name such as "Items_Price_2" is read as table Items, cell
                                    // Price, row 2. Any name that contains an underscore takes
                                    // this path.
                                    if (subFieldNames.Length > 1)
                                    {
                                        // .. if so, we assume the statistics holder is related to table cell
                                        string tableName = subFieldNames[0];
                                        string cellName = subFieldNames[1];
                                        int rowNo = Int32.Parse(subFieldNames[2]);
                                        // ..and then get the cell and call ReportFieldEdit on that cell and then again on the table
                                        IRegion cell = ((ITable)res.Regions[tableName]).Rows[rowNo].Regions[cellName];
                                        d.ReportFieldEdit((IField)cell, data.KeyCount, data.KeyCount > 0, data.EditTime, data.IdleTime);
                                    }
                                    else
                                    {
                                        // ..if not, we assume its a normal field and report such
                                        d.ReportFieldEdit((IField)res.Regions[data.Name], data.KeyCount, data.KeyCount > 0, data.EditTime, data.IdleTime);
                                    }
                                }

                                Logger.Instance.LogDebug("ReportStateChange, docIdleTime = " + docIdleTime);
                                // The totals are reported once per save, after every field has
                                // been reported. The state passed in is -1.
                                doc.ReportStateChange((EStatisticsDocState)(-1), docEdited, docEditTime, docIdleTime);
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        // Field reports already made before the exception stay in place. The
                        // document-level report is skipped.
                        Logger.Instance.LogException(e);
                    }
                }
            );
        }
        #endregion
    }
}
