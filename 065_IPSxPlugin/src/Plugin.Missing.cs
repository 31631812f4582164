// The missing part of the plug-in assembly IPSxPlugin, written from its callers (bodies of members no job here runs throw NotImplementedException).
using System;
using System.Collections.Generic;
using IPSxCore;
using IPSxCore.Expression;

namespace IPSxPlugin
{
    public partial class ConnectorDrareNoFactory : PluginFactory
    {
        public static dynamic Instance { get; set; }
    }
    public partial class ConnectorDrareNoSettings : Settings
    {
        public dynamic UpdateUI { get; set; }
        public dynamic External { get; set; }
        public dynamic BaseDirectory { get; set; }
        public dynamic ConfigData { get; set; }
        public virtual dynamic WriteInput(params object[] args) { throw new NotImplementedException(); }
        public dynamic Target { get; set; }
        public virtual dynamic GetErrorMessage(params object[] args) { throw new NotImplementedException(); }
        public dynamic FormatId { get; set; }
        public dynamic Input { get; set; }
        public virtual dynamic GetTarget(params object[] args) { throw new NotImplementedException(); }
        public dynamic EliminateCounter { get; set; }
        public dynamic EliminateCounterForSingleDocument { get; set; }
        public dynamic Filename { get; set; }
        public dynamic ImageMode { get; set; }
        public dynamic Delimiter { get; set; }
        public virtual dynamic Disconnect(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Connect(params object[] args) { throw new NotImplementedException(); }
        public dynamic ConfigFile { get; set; }
        public virtual dynamic WriteConfig(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetConfigFile(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetMagicKey(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic IsRegistered(params object[] args) { throw new NotImplementedException(); }
        public dynamic OAuthBased { get; set; }
        public dynamic Token { get; set; }
        public dynamic Config { get; set; }
        public dynamic Folder { get; set; }
        public dynamic FolderId { get; set; }
        public dynamic Output { get; set; }
        public dynamic OutputType { get; set; }
        public dynamic PromptForSettings { get; set; }
        public dynamic Connected { get; set; }
    }
    public partial class DataSourceExcel : Plugin
    {
    }
    public partial class DataSourceExcelSettings : Settings
    {
        public dynamic ColumnToHeader { get; set; }
        public virtual dynamic OpenWorkbook(params object[] args) { throw new NotImplementedException(); }
        public dynamic FirstLineIsHeader { get; set; }
        public dynamic Message { get; set; }
        public dynamic Sheet { get; set; }
        public dynamic TextFile { get; set; }
        public dynamic File { get; set; }
        public dynamic Delimiter { get; set; }
        public dynamic Column1 { get; set; }
        public dynamic Column2 { get; set; }
        public dynamic ColumnSelection { get; set; }
        public virtual dynamic GetValuesProvider(params object[] args) { throw new NotImplementedException(); }
        public dynamic Values { get; set; }
        public dynamic Criteria { get; set; }
    }
    public partial class DataSourceValuesProvider
    {
        public dynamic Values { get; set; }
    }
    public partial class OutputSettings : Settings
    {
        public dynamic Condition { get; set; }
        public dynamic External { get; set; }
        public dynamic PrimaryLanguage { get; set; }
        public dynamic SecondaryLanguage { get; set; }
        public dynamic ThirdLanguage { get; set; }
        public dynamic FourthLanguage { get; set; }
        public virtual dynamic CreateBookmarkConfig(params object[] args) { throw new NotImplementedException(); }
        public dynamic Threads { get; set; }
        public virtual dynamic Write(params object[] args) { throw new NotImplementedException(); }
        public dynamic ImageOnly { get; set; }
    }
}
