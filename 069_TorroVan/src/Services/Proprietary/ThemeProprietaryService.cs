using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using IThemeService = TorroVan.Services.IThemeService;

namespace TorroVan.Services.Proprietary
{


/// <summary>
/// Adapts IThemeService to TorroVan.Services.API.Theme. The connection is always passed as the last
/// argument.
/// </summary>
internal class ThemeProprietaryService : IThemeService,IService
{
	/// <summary>
	/// Shared by all calls of this instance. It selects which database's theme is read or written.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public ThemeProprietaryService(Connection dcc)
	{
		// Stored as given, with no check.
		this.dcc = dcc;
	}


	/// <summary>
	/// EN - Loads the current database theme configuration.
	/// </summary>
	public MDatabaseThemeConfiguration LoadThemeConfiguration()
	{
		// Reads the configuration of the database bound to dcc.
		return
			TorroVan.Services.API.Theme.LoadThemeConfiguration
			(
				dcc
			);
	}


	/// <summary>
	/// EN - Saves the current database theme configuration.
	/// </summary>
	/// <param name="themeConfiguration">
	/// EN - Database theme configuration to save.
	/// </param>
	public void SaveThemeConfiguration
	(
		MDatabaseThemeConfiguration themeConfiguration
	)
	{
		// Writes to the same database that LoadThemeConfiguration reads, so the two calls form a
		// load-modify-save pair.
		TorroVan.Services.API.Theme.SaveThemeConfiguration
		(
			 themeConfiguration
			,dcc
		);
	}


	/// <summary>
	/// EN - Gets the database logo.
	/// </summary>
	/// <param name="databaseCode">
	/// EN - Database code.
	/// </param>
	public MImage GetDatabaseLogo
	(
		MCode databaseCode
	)
	{
		// Takes an explicit databaseCode in addition to the connection. Which of the two decides
		// the target is up to Theme.GetDatabaseLogo.
		return
			TorroVan.Services.API.Theme.GetDatabaseLogo
			(
				 databaseCode
				,dcc
			);
	}


	/// <summary>
	/// EN - Lists available themes.
	/// </summary>
	public IList<MString> ListAvailableThemes()
	{
		return
			TorroVan.Services.API.Theme.ListAvailableThemes
			(
				dcc
			);
	}


	/// <summary>
	/// EN - loads an image by its name.
	/// </summary>
	/// <param name="imageName">
	/// EN - Name of the target image.
	/// </param>
	public MImage LoadImage
	(
		MString imageName
	)
	{
		return
			TorroVan.Services.API.Theme.LoadImage
			(
				 imageName
				,dcc
			);
	}


	/// <summary>
	/// EN - Loads all the images which have been modified since the given date.
	/// </summary>
	/// <param name="lastModified">
	/// EN - Date of prior reference.
	/// </param>
	public IList<MImage> LoadAllImages
	(
		MDate lastModified
	)
	{
		// Returns only images modified since lastModified, which lets a client refresh a cache
		// incrementally.
		return
			TorroVan.Services.API.Theme.LoadAllImages
			(
				 lastModified
				,dcc
			);
	}


	public IList<MImage> SearchImages()
	{
		return TorroVan.Services.API.Theme.SearchImages(dcc);
	}


	public TorroVan.Types.BinaryData DownloadImage(MString imageName)
	{
		return TorroVan.Services.API.Theme.DownloadImage(imageName, dcc);
	}


}
}
