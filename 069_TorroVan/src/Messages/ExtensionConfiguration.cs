/*
 * Field declarations for two partial message classes: the base extension configuration holds one
 * MCode, and the accounts-payable configuration holds its settings.
 */
namespace TorroVan.Messages {
	public partial class MExtensionConfiguration
	{
		
		public MCode Code;
	}
	public partial class MAccountsPayableExtensionConfiguration
	{
		
		public System.Collections.Generic.IList< string > RdpServers = new System.Collections.Generic.List< string >();
		
		public string MasterDataFileFolder;
		
		public string WebVerifyURL;
		
		public string PaletteUrl;
		
		public bool UseDomain;
	}
}
