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
        public dynamic UpdateUI { get; set; }
        public virtual dynamic WriteInput(params object[] args) { throw new NotImplementedException(); }
        public dynamic FormatId { get; set; }
        public dynamic EliminateCounter { get; set; }
        public dynamic EliminateCounterForSingleDocument { get; set; }
        public dynamic Filename { get; set; }
        public dynamic ImageMode { get; set; }
        public dynamic Delimiter { get; set; }
        public dynamic Output { get; set; }
        public dynamic OutputType { get; set; }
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
