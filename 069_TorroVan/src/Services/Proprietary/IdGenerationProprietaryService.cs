using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	/// <summary>
	/// Proxy over API.IdGeneration; counters are named by string, not by code.
	/// </summary>
	internal class IdGenerationProprietaryService : IIdGenerationService
	{
		#region Instance properties and methods
		
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public IdGenerationProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ CRUD methods ------------
		
		/// <summary>
		/// GetNextId : Get a new IdGeneration value
		/// </summary>
		/// <param name="increment">if null, use the generator's defautl increment, if not null, add the value of the increment to the counter</param>
		/// <returns>Value of the new counter</returns>
		public TorroVan.Messages.MLong GetNextId(TorroVan.Messages.MString @tmpthisinstance, TorroVan.Messages.MLong @increment)
		{
			return API.IdGeneration.GetNextId(@tmpthisinstance, @increment, dcc);
		}

		/// <summary>
		/// Reset : Reset a counter for id generation
		/// </summary>
		/// <param name="initialValue">if null, use the generator default initial value, else set the value of the counter</param>
		public void Reset(TorroVan.Messages.MString @tmpthisinstance, TorroVan.Messages.MLong @initialValue)
		{
			API.IdGeneration.Reset(@tmpthisinstance, @initialValue, dcc);
		}

		public void Delete(TorroVan.Messages.MString @tmpthisinstance)
		{
			API.IdGeneration.Delete(@tmpthisinstance, dcc);
		}
		
		#endregion
	}
}
