using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using IWebDAVService = TorroVan.Services.IWebDAVService;

namespace TorroVan.Services.Proprietary
{
/// <summary>
/// Adapts IWebDAVService to TorroVan.Services.API.WebDAV, for the database bound to the connection.
/// </summary>
internal class WebDAVProprietaryService : IWebDAVService,IService
{
	/// <summary>
	/// Set once in the constructor. It decides which database's WebDAV options are read or written.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public WebDAVProprietaryService(Connection dcc)
	{
		// Stored as given, with no check.
		this.dcc = dcc;
	}


	/// <summary>
	/// EN - Loads WebDAV configuration for the current database.
	/// </summary>
	public MDatabaseWebDAVOptions LoadConfiguration()
	{
		return
			TorroVan.Services.API.WebDAV.LoadConfiguration
			(
				dcc
			);
	}


	/// <summary>
	/// EN - Saves given WebDAV configuration for the current database.
	/// </summary>
	/// <param name="webdavConfiguration">
	/// EN - WebDAV configuration to save.
	/// </param>
	public void SaveConfiguration
	(
		MDatabaseWebDAVOptions webdavConfiguration
	)
	{
		// Pairs with LoadConfiguration on the same database. The data source is not checked here
		// with ValidateWebDAVCompatibility.
		TorroVan.Services.API.WebDAV.SaveConfiguration
		(
			 webdavConfiguration
			,dcc
		);
	}


	/// <summary>
	/// EN - Checks if WebDAV service is supported by the current database's underlying data source.
	/// </summary>
	public MBool ValidateWebDAVCompatibility()
	{
		// Reports support as an MBool. Callers can check it before SaveConfiguration.
		return
			TorroVan.Services.API.WebDAV.ValidateWebDAVCompatibility
			(
				dcc
			);
	}


}
}
