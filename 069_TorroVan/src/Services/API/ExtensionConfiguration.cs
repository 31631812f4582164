/*
 * Loads and saves an extension's configuration through a Connection the caller supplies.
 * LoadConfiguration sends the extension code and fills a new MExtensionConfiguration.
 * SaveConfiguration sends a whole configuration back with the true flag and returns nothing.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.API
{
	public class ExtensionConfiguration 
	{
		private ExtensionConfiguration()
		{
		}
        									public static MExtensionConfiguration LoadConfiguration(MCode extensionCode, Connection connection)
													{
																							var _ret_value_ = new MExtensionConfiguration();
							 connection.CallSingle(false, "ExtensionConfiguration" ,"loadConfiguration" , new string[] {"extensionCode" }, new System.Type[] { typeof(MCode) }, new IMessage[] {extensionCode }, _ret_value_ );
							 return _ret_value_;
					}

										public static void SaveConfiguration(MExtensionConfiguration extensionConfiguration, Connection connection)
										{
							 // No extension code is sent separately; the configuration object is
							 // the only argument.
							 connection.CallNone(true, "ExtensionConfiguration" ,"saveConfiguration" , new string[] {"extensionConfiguration" }, new System.Type[] { typeof(MExtensionConfiguration) }, new IMessage[] {extensionConfiguration });
					}

	}
}
