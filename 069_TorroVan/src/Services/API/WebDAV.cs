/*
 * Wraps the WebDAV remote service: it reads and saves an MDatabaseWebDAVOptions configuration and
 * asks for a compatibility check returned as an MBool, each through one call on the supplied
 * Connection.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
namespace TorroVan.Services.API
{
	public class WebDAV
	{
		private WebDAV()
		{
		}
		public static MDatabaseWebDAVOptions LoadConfiguration(Connection connection)
		{
			MDatabaseWebDAVOptions result = new MDatabaseWebDAVOptions();
			// With no parameters, empty arrays are still passed, so the three argument lists keep
			// the same length.
			connection.CallSingle<MDatabaseWebDAVOptions>(false, "WebDAV", "loadConfiguration", new string[0], new Type[0], new IMessage[0], result);
			return result;
		}
		public static void SaveConfiguration(MDatabaseWebDAVOptions webdavConfiguration, Connection connection)
		{
			connection.CallNone(true, "WebDAV", "saveConfiguration", new string[]{"webdavConfiguration"}, new Type[]{typeof(MDatabaseWebDAVOptions)}, new IMessage[]{webdavConfiguration});
		}
		public static MBool ValidateWebDAVCompatibility(Connection connection)
		{
			MBool result = new MBool();
			connection.CallSingle<MBool>(false, "WebDAV", "validateWebDAVCompatibility", new string[0], new Type[0], new IMessage[0], result);
			return result;
		}
	}
}
