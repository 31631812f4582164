/*
 * Static wrapper for the database's S3 storage-engine configuration: one GET reads it and one PUT
 * replaces it, both at the same path with no extra path or query arguments.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API
{
	public class
	StorageEngineS3
	{
		#region #================= Interface

		/// <summary>
		/// The private constructor stops callers from creating instances, so only the static
		/// members are used.
		/// </summary>
		private StorageEngineS3(){}

		public static MS3Configuration
		LoadConfiguration(
			Connection connection_ //!< [in] connection data
		)
		{
			return connection_.SendGet<MS3Configuration>(
				"/database/code({database})/storageengines3/configuration",
				new string[]{},
				new IMessage[]{},
				new string[]{},
				new IMessage[]{});
		}

		public static void
		StoreConfiguration(
			MS3Configuration configuration_,
			Connection connection_ //!< [in] connection data
		)
		{
			connection_.SendPut<object>(
				"/database/code({database})/storageengines3/configuration",
				new string[]{},
				new IMessage[]{},
				configuration_);
		}

		#endregion
	}
}
