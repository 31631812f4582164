using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using IThesaurusService = TorroVan.Services.IThesaurusService;

namespace TorroVan.Services.Proprietary
{


/// <summary>
/// Adapts IThesaurusService to TorroVan.Services.API.Thesaurus. Arguments pass through unchanged,
/// followed by the stored connection.
/// </summary>
internal class ThesaurusProprietaryService : IThesaurusService,IService
{
	/// <summary>
	/// The single database connection used for every thesaurus call on this instance.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public ThesaurusProprietaryService(Connection dcc)
	{
		// No null check. The connection is stored exactly as passed.
		this.dcc = dcc;
	}


	/// <summary>
	/// Create a thesaurus.
	/// </summary>
	/// <param name="thesaurus">
	/// EN - The values characterizing the thesaurus to create.
	/// </param>
	public MCode Create
	(
		MThesaurusCreateData thesaurus
	)
	{
		// Returns the code assigned by Thesaurus.Create. The create data is not inspected here.
		return
			TorroVan.Services.API.Thesaurus.Create
			(
				 thesaurus
				,dcc
			);
	}


	/// <summary>
	/// Count the thesaurus matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public MInteger Count
	(
		MThesaurusSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.Thesaurus.Count
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search thesaurus matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MThesaurusInfo> Search
	(
		MThesaurusSearchCriteria criteria
	)
	{
		// Search and SearchShortInfo share the criteria type and differ only in the detail of the
		// objects returned.
		return
			TorroVan.Services.API.Thesaurus.Search
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search thesaurus matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MThesaurusShortInfo> SearchShortInfo
	(
		MThesaurusSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.Thesaurus.SearchShortInfo
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Load the information on a single thesaurus.
	/// </summary>
	/// <param name="code">
	/// EN - The thesaurus's identifier.
	/// </param>
	public MThesaurusInfo Load
	(
		MCode code
	)
	{
		return
			TorroVan.Services.API.Thesaurus.Load
			(
				 code
				,dcc
			);
	}


	/// <summary>
	/// Update the definition of a thesaurus.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target thesaurus's identifier.
	/// </param>
	/// <param name="data">
	/// EN - Data for updating the thesaurus' definition.
	/// </param>
	public void Update
	(
		MCode tmpthisinstance
		, MThesaurusData data
	)
	{
		// The target is identified by tmpthisinstance. The content to apply is in data.
		TorroVan.Services.API.Thesaurus.Update
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Deactivate the thesaurus.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target thesaurus's identifier.
	/// </param>
	public void Desactivate
	(
		MCode tmpthisinstance
	)
	{
		// Reversible through Reactivate, unlike Delete.
		TorroVan.Services.API.Thesaurus.Desactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Reactivate a deactivated thesaurus.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target thesaurus's identifier.
	/// </param>
	public void Reactivate
	(
		MCode tmpthisinstance
	)
	{
		TorroVan.Services.API.Thesaurus.Reactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Delete a thesaurus.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target thesaurus's identifier.
	/// </param>
	public void Delete
	(
		MCode tmpthisinstance
	)
	{
		// Irreversible counterpart of Desactivate. Its preconditions are checked in
		// Thesaurus.Delete.
		TorroVan.Services.API.Thesaurus.Delete
		(
			 tmpthisinstance
			,dcc
		);
	}


}
}
