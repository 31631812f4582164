/*
 * Wraps an IDCObjectService and serves four per-object lookups (short, index-card, plain and full
 * info) from in-memory caches keyed by MCode. Searches, downloads and the other queries go to the
 * wrapped service every time and neither read nor fill those caches. Most mutating calls forward
 * to the wrapped service first and then drop the changed object's entries from all four caches, so
 * the next load of that code fetches fresh data. The home code is fetched once and then kept in a
 * field. Callers see the same IDCObjectService contract; only the number of backend calls changes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

using TorroVan.Messages;
using TorroVan.DataCache;
using TorroVan.Services;
using TorroVan.Services.Cache;

namespace TorroVan.Services.Cache
{
	public class PresentationDCObjectService : IDCObjectService, IService
	{
		#region Fields

		/// <summary>
		/// Every delegated call goes through this reference. It is not null-checked, so a null
		/// service fails at its first use, including the first cache miss.
		/// </summary>
		private IDCObjectService dcobjectService;
		/// <summary>
		/// Filled lazily by GetHome. Null means not fetched yet, or that the backend returned null.
		/// Nothing in this class clears it once it holds a value.
		/// </summary>
		private MCode homeCache;

		/// <summary>
		/// Each mutation method below removes the code from all four caches together. A new
		/// per-object cache must be added to every one of those removal blocks; otherwise it keeps
		/// serving data from before the change.
		/// </summary>
		private TorroVan.DataCache.Cache<MCode, MDCObjectFullInfo> cacheFullInfo;
		private TorroVan.DataCache.Cache<MCode, MDCObjectInfo> cacheInfo;
		private TorroVan.DataCache.Cache<MCode, MDCObjectShortInfo> cacheShortInfo;
		private TorroVan.DataCache.Cache<MCode, MDCObjectIndexCardInfo> cacheIndexCardInfo;
		private TorroVan.DataCache.Cache<MCode, IList<MDCObjectShortInfo>> cacheAncestor;

		#endregion

		#region Constructors

		public PresentationDCObjectService(IDCObjectService dcobjectService)
		{
			this.dcobjectService = dcobjectService;
			this.homeCache = null;

			cacheFullInfo = new TorroVan.DataCache.Cache<MCode, MDCObjectFullInfo>(60);

			cacheInfo = new TorroVan.DataCache.Cache<MCode, MDCObjectInfo>(60);

			cacheShortInfo = new TorroVan.DataCache.Cache<MCode, MDCObjectShortInfo>(60);

			cacheIndexCardInfo = new TorroVan.DataCache.Cache<MCode, MDCObjectIndexCardInfo>(60);

		}

		#endregion

		#region Methods

		#region Global

		/// <summary>
		/// Builds a fixed code locally on each call, without asking the wrapped service.
		/// </summary>
		public MCode GetRoot()
		{
			return new MCode("1");
		}

		/// <summary>
		/// Asks the wrapped service at most once per non-null answer and then reuses it. If the
		/// service returns null, the null check stays true and the next call asks again. A home
		/// that later changes on the server is not seen by this instance after the first non-null
		/// fetch.
		/// </summary>
		public MCode GetHome()
		{
			if (homeCache == null)
			{
				homeCache = dcobjectService.GetHome();
			}

			return homeCache;
		}

		/// <summary>
		/// Like GetRoot, this is a constant code built here with no backend call.
		/// </summary>
		public MCode GetPredefinedSavedQueries()
		{
			return new MCode("-2");
		}

		public MDCObjectCreateData PrepareCreate(MDCObjectPosition position, MDCObjectCreateData definition)
		{
			return dcobjectService.PrepareCreate(position, definition);
		}

		/// <summary>
		/// Creating an object invalidates nothing. The new object has no entries yet, and cached
		/// entries of the object at the given position stay as they are.
		/// </summary>
		public MCode Create(MDCObjectPosition position, MDCObjectCreateData definition)
		{
			return dcobjectService.Create(position, definition);
		}

		/// <summary>
		/// srcObject's cached entries are not removed here, so loads of it after this call can
		/// still return data cached before it.
		/// </summary>
		public MCode CreateBasedOnCut(MDCObjectPosition position, MDCObjectCreateData definition, MCode srcObject, MDCObjectCutOptions cutOptions)
		{
			return dcobjectService.CreateBasedOnCut(position, definition, srcObject, cutOptions);
		}

		/// <summary>
		/// None of the count and search calls below use the caches. A search can therefore return
		/// newer data than a cached Load of the same object, and it does not save a later Load from
		/// a backend call.
		/// </summary>
		public MInteger Count(MDCObjectUnifiedSearchCriteria criteria)
		{
			return dcobjectService.Count(criteria);
		}

		public MDCObjectSearchResultsInfo Search(MDCObjectUnifiedSearchCriteria criteria)
		{
			return dcobjectService.Search(criteria);
		}

		public MDCObjectSearchResultsId SearchId(MDCObjectUnifiedSearchCriteria criteria)
		{
			return dcobjectService.SearchId(criteria);
		}

		public MDCObjectSearchResultsShortInfo SearchShortInfo(MDCObjectUnifiedSearchCriteria criteria)
		{
			return dcobjectService.SearchShortInfo(criteria);
		}

		public MDCObjectSearchResultsIndexCardInfo SearchIndexCardInfo(MDCObjectUnifiedSearchCriteria criteria)
		{
			return dcobjectService.SearchIndexCardInfo(criteria);
		}

		public MDCObjectSearchResultsFullInfo SearchFullInfo(MDCObjectUnifiedSearchCriteria criteria)
		{
			return dcobjectService.SearchFullInfo(criteria);
		}

		public MDCObjectSearchResultsId SearchPathId(MDCObjectPathSearchCriteria criteria)
		{
			return dcobjectService.SearchPathId(criteria);
		}

		public MDCObjectSearchResultsShortInfo SearchPathShortInfo(MDCObjectPathSearchCriteria criteria)
		{
			return dcobjectService.SearchPathShortInfo(criteria);
		}

		public MDCObjectSearchResultsIndexCardInfo SearchPathIndexCardInfo(MDCObjectPathSearchCriteria criteria)
		{
			return dcobjectService.SearchPathIndexCardInfo(criteria);
		}

		public MDCObjectSearchResultsInfo SearchPathInfo(MDCObjectPathSearchCriteria criteria)
		{
			return dcobjectService.SearchPathInfo(criteria);
		}

		public MDCObjectSearchResultsFullInfo SearchPathFullInfo(MDCObjectPathSearchCriteria criteria)
		{
			return dcobjectService.SearchPathFullInfo(criteria);
		}

		public IList<MDCObjectShortInfo> SearchShortInfoOfAncestors(MCode startChild)
		{
			return dcobjectService.SearchShortInfoOfAncestors(startChild);
		}

		public IList<MDCObjectShortInfo> SearchShortInfoFromString(MString text)
		{
			return dcobjectService.SearchShortInfoFromString(text);
		}

		public IList<MDCObjectFullInfo> SearchFullInfoFromString(MString text)
		{
			return dcobjectService.SearchFullInfoFromString(text);
		}

		/// <summary>
		/// Read-through lookup: a hit returns without a backend call, and on a miss the backend
		/// result is stored under the code and then returned. For example, two calls with the same
		/// code and no removal in between can be answered by one backend call, with the second
		/// coming from cacheShortInfo.
		/// </summary>
		public MDCObjectShortInfo LoadShortInfo(MCode code)
		{
			MDCObjectShortInfo result = cacheShortInfo.Get(code);

			// A null from the cache counts as a miss. If the backend returns null, Put is still
			// called with it, but the same check sends each later call for that code back to the
			// backend.
			if (result != null)
			{
				return result;
			}

			result = dcobjectService.LoadShortInfo(code);

			// Stored before returning so the next load of this code can be a hit. Every mutation
			// method must remove it again for changes to show.
			cacheShortInfo.Put(code, result);

			return result;
		}

		/// <summary>
		/// Same read-through pattern as LoadShortInfo, over cacheIndexCardInfo.
		/// </summary>
		public MDCObjectIndexCardInfo LoadIndexCardInfo(MCode code)
		{
			MDCObjectIndexCardInfo result = cacheIndexCardInfo.Get(code);

			if (result != null)
			{
				return result;
			}

			result = dcobjectService.LoadIndexCardInfo(code);

			cacheIndexCardInfo.Put(code, result);

			return result;
		}

		/// <summary>
		/// Same read-through pattern as LoadShortInfo, over cacheInfo.
		/// </summary>
		public MDCObjectInfo Load(MCode code)
		{
			MDCObjectInfo result = cacheInfo.Get(code);

			if (result != null)
			{
				return result;
			}

			result = dcobjectService.Load(code);

			cacheInfo.Put(code, result);

			return result;
		}

		/// <summary>
		/// Same read-through pattern as LoadShortInfo, over cacheFullInfo.
		/// </summary>
		public MDCObjectFullInfo LoadFullInfo(MCode code)
		{
			MDCObjectFullInfo result = cacheFullInfo.Get(code);

			if (result != null)
			{
				return result;
			}

			result = dcobjectService.LoadFullInfo(code);

			cacheFullInfo.Put(code, result);

			return result;
		}

		public IList<MCode> ResolvePath(MDCObjectPath path)
		{
			return dcobjectService.ResolvePath(path);
		}

		/// <summary>
		/// Creating a path removes no cached entries, including those of objects along the path.
		/// </summary>
		public IList<MCode> CreatePath(MDCObjectPathCreateData path)
		{
			return dcobjectService.CreatePath(path);
		}

		public MIndexModelInfo UpdateIndexModelBasedOnContext(MIndexModelInfo indexCard, MDCObjectCreateData context)
		{
			return dcobjectService.UpdateIndexModelBasedOnContext(indexCard, context);
		}

		#endregion Global

		#region Specific

		/// <summary>
		/// The backend call runs first and the four removals follow it. If the call throws, the
		/// removals are skipped and the old entries stay cached. Most mutation methods below follow
		/// this same order.
		/// </summary>
		public void Reserve(MCode thisinstance)
		{
			dcobjectService.Reserve(thisinstance);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Same forward-then-remove pattern as Reserve.
		/// </summary>
		public void Unreserve(MCode thisinstance)
		{
			dcobjectService.Unreserve(thisinstance);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Only a new object is created, so nothing is removed. The copied object and the target
		/// position keep their cached entries.
		/// </summary>
		public MCode Copy(MCode thisinstance, MDCObjectPosition position)
		{
			return dcobjectService.Copy(thisinstance, position);
		}

		/// <summary>
		/// Cache entries are removed after the move, so later loads return the new position.
		/// </summary>
		public void Move(MCode thisinstance, MDCObjectPosition position)
		{
			dcobjectService.Move(thisinstance, position);

			// Only the moved object's entries go. Cached data of any other object, such as the
			// position's target, is kept.
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Cache entries are removed after the call, so later loads of this object return its
		/// current state.
		/// </summary>
		public void LogicalDelete(MCode thisinstance)
		{
			dcobjectService.LogicalDelete(thisinstance);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		public void LogicalUndelete(MCode thisinstance)
		{
			dcobjectService.LogicalUndelete(thisinstance);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// After this, a Load of the code misses the cache, and its result is whatever the backend
		/// returns for a deleted object.
		/// </summary>
		public void Delete(MCode thisinstance)
		{
			dcobjectService.Delete(thisinstance);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Entries are dropped after the event is applied. ListAvailableEvents is never cached, so
		/// it reflects the new state right away.
		/// </summary>
		public void ApplyEvent(MCode thisinstance, MFSMEventInstance eventInstance)
		{
			dcobjectService.ApplyEvent(thisinstance, eventInstance);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		public IList<MCode> ListAvailableEvents(MCode thisinstance)
		{
			return dcobjectService.ListAvailableEvents(thisinstance);
		}

		/// <summary>
		/// Only the parent's entries are removed. The children listed in ids keep whatever is
		/// cached for them.
		/// </summary>
		public void ReorderChildren(MCode thisinstance, MCodeList ids)
		{
			dcobjectService.ReorderChildren(thisinstance, ids);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		public void Update(MCode thisinstance, MDCObjectUpdateData data)
		{
			dcobjectService.Update(thisinstance, data);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Although a position is passed, only thisinstance's entries are removed, as in Move.
		/// </summary>
		public void Transform(MCode thisinstance, MDCObjectPosition position, MDCObjectTransformationData definition)
		{
			dcobjectService.Transform(thisinstance, position, definition);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);

		}

		public void UpdateBaseProperties(MCode thisinstance, MDCObjectBaseProperties props)
		{
			dcobjectService.UpdateBaseProperties(thisinstance, props);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);

		}

		/// <summary>
		/// UpdateIndexCard and UpdateIndexCardPart clear the same four caches, not just
		/// cacheIndexCardInfo.
		/// </summary>
		public void UpdateIndexCard(MCode thisinstance, MIndexCard card)
		{
			dcobjectService.UpdateIndexCard(thisinstance, card);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);

		}

		public void UpdateRetention(MCode thisinstance, MDCObjectRetentionDataUpdate ret)
		{
			dcobjectService.UpdateRetention(thisinstance, ret);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);

		}

		public void UpdateIndexCardPart(MCode thisinstance, MIndexCard card)
		{
			dcobjectService.UpdateIndexCardPart(thisinstance, card);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);

		}

		public void UpdateSecurity(MCode thisinstance, MDCObjectSecurityDataUpdate securityUpdate)
		{
			dcobjectService.UpdateSecurity(thisinstance, securityUpdate);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Unlike most mutators, the removals run before the backend call. The entries are
		/// therefore gone even if AddTextualNote throws. The returned note code is passed through
		/// untouched.
		/// </summary>
		public MCode AddTextualNote(MCode thisinstance, MDCObjectTextualNoteCreateData data)
		{
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
			return dcobjectService.AddTextualNote(thisinstance, data);
		}

		/// <summary>
		/// Same remove-then-call order as AddTextualNote.
		/// </summary>
		public MCode AddGraphicalNote(MCode thisinstance, MDCObjectGraphicalNoteCreateData data)
		{
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
			return dcobjectService.AddGraphicalNote(thisinstance, data);
		}

		public void UpdateGraphicalNote(MCode thisinstance, MDCObjectGraphicalNoteUpdateData data)
		{
			dcobjectService.UpdateGraphicalNote(thisinstance, data);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Downloads are read-only and uncached, so each call reaches the backend.
		/// </summary>
		public MDCObjectNoteFullInfo DownloadGraphicalNote(MCode thisinstance, MCode id)
		{
			return dcobjectService.DownloadGraphicalNote(thisinstance, id);
		}

		public void DeleteNote(MCode thisinstance, MCode id)
		{
			dcobjectService.DeleteNote(thisinstance, id);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		public IList<MDCObjectFullLinkInfo> GetFullLinkInfos(MCode thisinstance)
		{
			return dcobjectService.GetFullLinkInfos(thisinstance);
		}

		/// <summary>
		/// Only the source object's entries are removed; target's cached entries are not touched.
		/// </summary>
		public void AddLink(MCode thisinstance, MCode target, MCode category)
		{
			dcobjectService.AddLink(thisinstance, target, category);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);

		}
		public void DeleteLink(MCode thisinstance, MCode target, MCode category)
		{
			dcobjectService.DeleteLink(thisinstance, target, category);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// This call also drops all four entries, so the next load of the object goes to the
		/// backend.
		/// </summary>
		public void MarkAsRead(MCode thisinstance)
		{
			dcobjectService.MarkAsRead(thisinstance);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Entries are dropped after this call as after any other change to the object. The same
		/// applies to AskRenditionRecomputation.
		/// </summary>
		public void AskFullTextReindexing(MCode thisinstance)
		{
			dcobjectService.AskFullTextReindexing(thisinstance);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		public void AskRenditionRecomputation(MCode thisinstance)
		{
			dcobjectService.AskRenditionRecomputation(thisinstance);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Same remove-then-call order as AddTextualNote; the new version's code comes straight
		/// from the backend.
		/// </summary>
		public MCode AddVersion(MCode thisinstance, MDCObjectVersionCreateData data)
		{
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
			return dcobjectService.AddVersion(thisinstance, data);
		}

		/// <summary>
		/// Same remove-then-call order as AddVersion.
		/// </summary>
		public MCode ReplaceVersion(MCode thisinstance, MDCObjectVersionReplaceData data)
		{
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
			return dcobjectService.ReplaceVersion(thisinstance, data);
		}

		/// <summary>
		/// Version and rendition downloads are not cached and remove nothing.
		/// </summary>
		public MDCObjectFullVersionInfo DownloadVersion(MCode thisinstance, MCode version)
		{
			return dcobjectService.DownloadVersion(thisinstance, version);
		}

		public MDCObjectFullRenditionInfo DownloadRendition(MCode thisinstance, MCode rendition)
		{
			return dcobjectService.DownloadRendition(thisinstance, rendition);
		}

		public IList<MString> SearchPossibleGroupValues(MDCObjectUnifiedSearchCriteria criteria, MCode field)
		{
			return dcobjectService.SearchPossibleGroupValues(criteria, field);
		}

		public void DeleteVersion(MCode thisinstance, MCode version)
		{
			dcobjectService.DeleteVersion(thisinstance, version);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Subscription changes drop the object's entries too. IsSubscriber is uncached and asks
		/// the backend each time.
		/// </summary>
		public void Subscribe(MCode thisinstance, MCode user)
		{
			dcobjectService.Subscribe(thisinstance, user);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		public void Unsubscribe(MCode thisinstance, MCode user)
		{
			dcobjectService.Unsubscribe(thisinstance, user);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		public MBool IsSubscriber(MCode thisinstance, MCode user)
		{
			return dcobjectService.IsSubscriber(thisinstance, user);
		}

		/// <summary>
		/// Rendition changes remove the object's cache entries, so later loads show the current
		/// renditions.
		/// </summary>
		public MCode SetRendition(MCode thisinstance, MDCObjectRenditionCreateData data)
		{
			// The result is held in a local so that the removals can run after the backend call
			// and its code can still be returned.
			MCode result = dcobjectService.SetRendition(thisinstance, data);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
			return result;
		}

		public void DeleteRendition(MCode thisinstance, MCode rendition)
		{
			dcobjectService.DeleteRendition(thisinstance, rendition);
			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		/// <summary>
		/// Cache entries are removed after the server delete succeeds.
		/// </summary>
		public void PrivilegeDelete(MCode thisinstance, MDCObjectPrivilegeDeleteData reason)
		{
			dcobjectService.PrivilegeDelete(thisinstance, reason);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
		}

		public IList<MCode> SearchIdOfReplacements(MCode replacedObject)
		{
			return dcobjectService.SearchIdOfReplacements(replacedObject);
		}

		/// <summary>
		/// None of the three LTA calls touch the caches. This one also takes no object code, so it
		/// has no key to remove.
		/// </summary>
		public void AskLTARestore(MLTAID ltaId, MLTATransferID transferId)
		{
			dcobjectService.AskLTARestore(ltaId, transferId);
		}

		public void AskLTATransfer(MCode thisinstance)
		{
			dcobjectService.AskLTATransfer(thisinstance);
		}

		public void AskLTACheck(MCode thisinstance)
		{
			dcobjectService.AskLTACheck(thisinstance);
		}

		/// <summary>
		/// Both objects' cache entries are removed here.
		/// </summary>
		public void Replace(MCode thisinstance, MCode replacement)
		{
			dcobjectService.Replace(thisinstance, replacement);

			cacheShortInfo.Remove(thisinstance);
			cacheIndexCardInfo.Remove(thisinstance);
			cacheInfo.Remove(thisinstance);
			cacheFullInfo.Remove(thisinstance);
			// The same four removals are repeated with the replacement's code, since both objects
			// change in one call.
			cacheShortInfo.Remove(replacement);
			cacheIndexCardInfo.Remove(replacement);
			cacheInfo.Remove(replacement);
			cacheFullInfo.Remove(replacement);
		}

		public IList<MGroupTreeNode> SearchGroupTree(MDCObjectUnifiedSearchCriteria criteria, MCodeList fields)
		{
			return dcobjectService.SearchGroupTree(criteria, fields);
		}

		public MString EvaluateExpression(MString expression, MIndexModelFieldInfo fieldInfo)
		{
			return dcobjectService.EvaluateExpression(expression, fieldInfo);
		}

		/// <summary>
		/// As in CreateBasedOnCut, srcObject's cached entries are not removed.
		/// </summary>
		public MCode CreateBasedOnMerge(MDCObjectPosition position, MDCObjectCreateData definition, MCode srcObject, MDCObjectMergeOptions mergeOptions)
		{
			return dcobjectService.CreateBasedOnMerge(position, definition, srcObject, mergeOptions);
		}

		/// <summary>
		/// The info object is passed on as given, which may be one served from cacheInfo by Load.
		/// </summary>
		public MViewerScriptResult CallViewerScript( MDCObjectInfo objectInfo)
		{
			return dcobjectService.CallViewerScript(objectInfo);
		}
		#endregion Specific

		#endregion Methods
	}
}
