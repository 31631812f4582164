using TorroVan.Messages;
using System.Collections;
using System.Collections.Generic;

using System.IO;
namespace TorroVan.Services.Cache
{
	/// <summary>
	/// Caches chunks by code for Load. Searches and check reports always go to the server.
	/// </summary>
	public class PresentationSpaceService : ISpaceService , IService
	{
		#region Construction
		public PresentationSpaceService (ISpaceService spaceService) 
		{
			this.spaceService = spaceService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MChunkInfo>();
		}
		#endregion
		#region Fields
		ISpaceService spaceService ;
		TorroVan.DataCache.Cache<MCode, MChunkInfo> cache;
		#endregion
		#region Methods
		#region Search
		/// <summary>
		/// Find a list of chunks corresponding to specified criteria.
		/// </summary>
		/// <param name="tmpparamcriteria">The specified research criteria</param>
		/// <returns>A list of chunks</returns>
		public IList<MChunkInfo> Search(MChunkSearchCriteria tmpparamcriteria)
		{
			return this.spaceService.Search(tmpparamcriteria);
		}
		#endregion
		#region State 
		/// <summary>
		/// Loads the specified chunk.
		/// </summary>
		/// <param name="tmpparamid">The id of the chunk to load</param>
		/// <returns>The chunk</returns>
		public MChunkInfo Load(MCode tmpparamid)
		{
			MChunkInfo result = this.cache.Get(tmpparamid);
			if (result != null)
			{
				return result;
			}
			result = this.spaceService.Load(tmpparamid);
			this.cache.Put(tmpparamid,result);
			return result;
		}
		#endregion
		#region Actions
		/// <summary>
		/// Desactivates a chunk
		/// </summary>
		/// <param name="tmpthisinstance">The concerned chunk</param>
		public void Desactivate(MCode tmpthisinstance)
		{
			this.spaceService.Desactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}

		/// <summary>
		/// Reactivates a chunk
		/// </summary>
		/// <param name="tmpthisinstance">The concerned chunk</param>
		public void Reactivate(MCode tmpthisinstance)
		{
			this.spaceService.Reactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}
		/// <summary>Generate the check report directly</summary>
		public MReportFullInfo GenerateCheckReportDirectly(MCode tmpthisinstance)
		{
			return this.spaceService.GenerateCheckReportDirectly(tmpthisinstance);
		}
		/// <summary>Generate the check report</summary>
		public MCode GenerateCheckReport(MCode tmpthisinstance)
		{
			return this.spaceService.GenerateCheckReport(tmpthisinstance);
		}
		#endregion
		#region Destruction
		public void Delete(MCode tmpthisinstance)
		{
			this.spaceService.Delete(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}
		#endregion
		#region Creation
		/// <summary>
		/// Create does not touch the cache. A new chunk has a code that was never cached, so there
		/// is nothing to evict.
		/// </summary>
		public void Create(MChunkCreateData chunkData)
		{
			this.spaceService.Create(chunkData);
		}
		#endregion
		#region Update
		/// <summary>
		/// Update forwards the change and evicts the cached chunk, so the next Load fetches
		/// the chunk again.
		/// </summary>
		public void Update(MCode tmpthisinstance,MChunkData chunkData)
		{
			this.spaceService.Update(tmpthisinstance,chunkData);
			this.cache.Remove(tmpthisinstance);
		}
		#endregion
		#endregion
	}
}
