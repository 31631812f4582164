// The missing part of the plug-in assembly IPSxPlugin, written from its callers (bodies of members no job here runs throw NotImplementedException).
using System;
using System.Collections.Generic;
using IPSxCore;
using IPSxCore.Expression;

namespace IPSxPlugin
{
    public partial class ConnectorDrareNoFactory : PluginFactory
    {
    }
    public partial class ConnectorDrareNoSettings : Settings
    {
        public bool UpdateUI { get; set; } = true;                  // the settings' panel follows their changes (off while an export connects)
        public virtual dynamic WriteInput(params object[] args) { throw new NotImplementedException(); }
        public string FormatId { get; set; }                        // the format the connector keeps a sent file in; none: its own
        public bool EliminateCounter { get; set; }                  // set by each export run: a sent file's name loses its counter
        public bool EliminateCounterForSingleDocument { get; set; } // so for a batch of a single document
        public IPSxCore.Expression.StringExpression Filename { get; set; }   // the sent file's name; none: the document's or image's
        public bool ImageMode { get; set; }                         // images named after the current document, else the one handed on
        public string Delimiter { get; set; } = "_";                // what stands before a name's counter ("Contract_0002")
        public string Output { get; set; }                          // only output paths below this folder are sent; none: any
        public string OutputType { get; set; }                      // only output paths of this output type are sent; none: any
    }
    public partial class DataSourceExcel
    {
    }
    public partial class DataSourceExcelSettings : Settings
    {
    }
    public partial class DataSourceValuesProvider
    {
    }
}
