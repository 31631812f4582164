/*
 * Handles object operations in-process: each method passes its arguments, in the same order, to
 * the API.DCObject method of the same name and appends the stored connection as the last argument.
 * Results come back unchanged, and void methods return as soon as the API call does. Nothing is
 * checked, converted or caught here, so any exception raised by the API reaches the caller as is.
 * The one connection is the only state, and every call made through an instance shares it.
 */
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
    // Proprietary services are simple delegations to internal API.
    internal class DCObjectProprietaryService : IDCObjectService, IService
    {
        /// <summary>
        /// Assigned only in the constructor and never replaced afterwards, so every API.DCObject
        /// call made through one instance uses this same connection.
        /// </summary>
        private LowLevel.Connection dcc;
        /// <summary>
        /// The connection is stored without a null check. A null value is kept and handed to every
        /// later call, so its effect shows only then.
        /// </summary>
        public DCObjectProprietaryService(LowLevel.Connection dcc)
        {
            this.dcc = dcc;
        }
        /// <summary>
        /// GetRoot, GetHome and GetPredefinedSavedQueries take no arguments, so their results
        /// depend only on what the API returns for this connection.
        /// </summary>
        public MCode GetRoot()
        {
            return API.DCObject.GetRoot(dcc);
        }

        public MCode GetHome()
        {
            return API.DCObject.GetHome(dcc);
        }

        public MCode GetPredefinedSavedQueries()
        {
            return API.DCObject.GetPredefinedSavedQueries(dcc);
        }

        /// <summary>
        /// Returns the same type as its definition argument, so the result can be passed on as the
        /// definition for Create or either based-on variant. Nothing here makes PrepareCreate a
        /// required step before them.
        /// </summary>
        public MDCObjectCreateData PrepareCreate(MDCObjectPosition position, MDCObjectCreateData definition)
        {
            return API.DCObject.PrepareCreate(position, definition, dcc);
        }

        public MCode Create(MDCObjectPosition position, MDCObjectCreateData definition)
        {
            return API.DCObject.Create(position, definition, dcc);
        }

        /// <summary>
        /// Same arguments as Create, plus the source object's code and cut options;
        /// CreateBasedOnMerge differs only in taking merge options.
        /// </summary>
        public MCode CreateBasedOnCut(MDCObjectPosition position, MDCObjectCreateData definition, MCode srcObject, MDCObjectCutOptions cutOptions)
        {
            return API.DCObject.CreateBasedOnCut(position, definition, srcObject, cutOptions, dcc);
        }

        public MCode CreateBasedOnMerge(MDCObjectPosition position, MDCObjectCreateData definition, MCode srcObject, MDCObjectMergeOptions mergeOptions)
        {
            return API.DCObject.CreateBasedOnMerge(position, definition, srcObject, mergeOptions, dcc);
        }

        /// <summary>
        /// Uses the same unified criteria type as the searches below, so one criteria value can
        /// serve for both a count and a search.
        /// </summary>
        public MInteger Count(MDCObjectUnifiedSearchCriteria criteria)
        {
            return API.DCObject.Count(criteria, dcc);
        }

        /// <summary>
        /// The five unified searches share one criteria type and differ only in result type, from
        /// ids up to full info. The level of detail is chosen solely by which API method is called.
        /// </summary>
        public MDCObjectSearchResultsId SearchId(MDCObjectUnifiedSearchCriteria criteria)
        {
            return API.DCObject.SearchId(criteria, dcc);
        }

        public MDCObjectSearchResultsShortInfo SearchShortInfo(MDCObjectUnifiedSearchCriteria criteria)
        {
            return API.DCObject.SearchShortInfo(criteria, dcc);
        }

        public MDCObjectSearchResultsIndexCardInfo SearchIndexCardInfo(MDCObjectUnifiedSearchCriteria criteria)
        {
            return API.DCObject.SearchIndexCardInfo(criteria, dcc);
        }

        /// <summary>
        /// This is the unified counterpart of SearchPathInfo, since both return
        /// MDCObjectSearchResultsInfo, even though it is named Search.
        /// </summary>
        public MDCObjectSearchResultsInfo Search(MDCObjectUnifiedSearchCriteria criteria)
        {
            return API.DCObject.Search(criteria, dcc);
        }

        public MDCObjectSearchResultsFullInfo SearchFullInfo(MDCObjectUnifiedSearchCriteria criteria)
        {
            return API.DCObject.SearchFullInfo(criteria, dcc);
        }

        /// <summary>
        /// The path searches mirror the five unified ones, result type for result type, but take
        /// MDCObjectPathSearchCriteria instead.
        /// </summary>
        public MDCObjectSearchResultsId SearchPathId(MDCObjectPathSearchCriteria criteria)
        {
            return API.DCObject.SearchPathId(criteria, dcc);
        }

        public MDCObjectSearchResultsShortInfo SearchPathShortInfo(MDCObjectPathSearchCriteria criteria)
        {
            return API.DCObject.SearchPathShortInfo(criteria, dcc);
        }

        public MDCObjectSearchResultsIndexCardInfo SearchPathIndexCardInfo(MDCObjectPathSearchCriteria criteria)
        {
            return API.DCObject.SearchPathIndexCardInfo(criteria, dcc);
        }

        public MDCObjectSearchResultsInfo SearchPathInfo(MDCObjectPathSearchCriteria criteria)
        {
            return API.DCObject.SearchPathInfo(criteria, dcc);
        }

        public MDCObjectSearchResultsFullInfo SearchPathFullInfo(MDCObjectPathSearchCriteria criteria)
        {
            return API.DCObject.SearchPathFullInfo(criteria, dcc);
        }

        /// <summary>
        /// These return a plain IList rather than a results type. The list comes back from the API
        /// without being copied or filtered by this method.
        /// </summary>
        public System.Collections.Generic.IList<MDCObjectShortInfo> SearchShortInfoOfAncestors(MCode startChild)
        {
            return API.DCObject.SearchShortInfoOfAncestors(startChild, dcc);
        }

        public System.Collections.Generic.IList<MDCObjectShortInfo> SearchShortInfoFromString(MString text)
        {
            return API.DCObject.SearchShortInfoFromString(text, dcc);
        }

        public System.Collections.Generic.IList<MDCObjectFullInfo> SearchFullInfoFromString(MString text)
        {
            return API.DCObject.SearchFullInfoFromString(text, dcc);
        }

        /// <summary>
        /// Both group queries take the unified criteria plus a field selection: a single MCode for
        /// possible values, or an MCodeList for the tree.
        /// </summary>
        public System.Collections.Generic.IList<MString> SearchPossibleGroupValues(MDCObjectUnifiedSearchCriteria criteria, MCode field)
        {
            return API.DCObject.SearchPossibleGroupValues(criteria, field, dcc);
        }

        public System.Collections.Generic.IList<MGroupTreeNode> SearchGroupTree(MDCObjectUnifiedSearchCriteria criteria, MCodeList fields)
        {
            return API.DCObject.SearchGroupTree(criteria, fields, dcc);
        }

        public System.Collections.Generic.IList<MCode> SearchIdOfReplacements(MCode replacedObject)
        {
            return API.DCObject.SearchIdOfReplacements(replacedObject, dcc);
        }

        /// <summary>
        /// The four loads each take one object code and differ only in the info type they return.
        /// </summary>
        public MDCObjectInfo Load(MCode code)
        {
            return API.DCObject.Load(code, dcc);
        }

        public MDCObjectShortInfo LoadShortInfo(MCode code)
        {
            return API.DCObject.LoadShortInfo(code, dcc);
        }

        public MDCObjectIndexCardInfo LoadIndexCardInfo(MCode code)
        {
            return API.DCObject.LoadIndexCardInfo(code, dcc);
        }

        public MDCObjectFullInfo LoadFullInfo(MCode code)
        {
            return API.DCObject.LoadFullInfo(code, dcc);
        }

        /// <summary>
        /// Both path methods return a list of codes straight from the API. One resolves an existing
        /// path and the other takes create data.
        /// </summary>
        public System.Collections.Generic.IList<MCode> ResolvePath(MDCObjectPath path)
        {
            return API.DCObject.ResolvePath(path, dcc);
        }

        public System.Collections.Generic.IList<MCode> CreatePath(MDCObjectPathCreateData path)
        {
            return API.DCObject.CreatePath(path, dcc);
        }

        /// <summary>
        /// Takes the index model and the create data as context, and returns a new MIndexModelInfo.
        /// This method does not write that result back into indexCard.
        /// </summary>
        public MIndexModelInfo UpdateIndexModelBasedOnContext(MIndexModelInfo indexCard, MDCObjectCreateData context)
        {
            return API.DCObject.UpdateIndexModelBasedOnContext(indexCard, context, dcc);
        }

        /// <summary>
        /// Takes no object code; the two LTA identifiers are the only arguments, and nothing is
        /// returned.
        /// </summary>
        public void AskLTARestore(MLTAID ltaId, MLTATransferID transferId)
        {
            API.DCObject.AskLTARestore(ltaId, transferId, dcc);
        }

        public MString EvaluateExpression(MString expression, MIndexModelFieldInfo fieldInfo)
        {
            return API.DCObject.EvaluateExpression(expression, fieldInfo, dcc);
        }

        public MViewerScriptResult CallViewerScript(MDCObjectInfo objectInfo)
        {
            return API.DCObject.CallViewerScript(objectInfo, dcc);
        }

        /// <summary>
        /// From here on, tmpthisinstance is passed first to the API, before any other argument.
        /// Reserve and Unreserve are separate forwards, and this class keeps no record of which
        /// codes are reserved.
        /// </summary>
        public void Reserve(MCode tmpthisinstance)
        {
            API.DCObject.Reserve(tmpthisinstance, dcc);
        }

        public void Unreserve(MCode tmpthisinstance)
        {
            API.DCObject.Unreserve(tmpthisinstance, dcc);
        }

        /// <summary>
        /// Copy returns a code from the API while Move returns nothing. Both take the target as the
        /// same MDCObjectPosition type that the create methods use.
        /// </summary>
        public MCode Copy(MCode tmpthisinstance, MDCObjectPosition position)
        {
            return API.DCObject.Copy(tmpthisinstance, position, dcc);
        }

        public void Move(MCode tmpthisinstance, MDCObjectPosition position)
        {
            API.DCObject.Move(tmpthisinstance, position, dcc);
        }

        /// <summary>
        /// LogicalDelete, LogicalUndelete, Delete and PrivilegeDelete each reach a different API
        /// method. Only PrivilegeDelete carries extra data.
        /// </summary>
        public void LogicalDelete(MCode tmpthisinstance)
        {
            API.DCObject.LogicalDelete(tmpthisinstance, dcc);
        }

        public void LogicalUndelete(MCode tmpthisinstance)
        {
            API.DCObject.LogicalUndelete(tmpthisinstance, dcc);
        }

        public void Delete(MCode tmpthisinstance)
        {
            API.DCObject.Delete(tmpthisinstance, dcc);
        }

        public void PrivilegeDelete(MCode tmpthisinstance, MDCObjectPrivilegeDeleteData reason)
        {
            API.DCObject.PrivilegeDelete(tmpthisinstance, reason, dcc);
        }

        /// <summary>
        /// ApplyEvent does not compare the event instance against the codes that
        /// ListAvailableEvents returns.
        /// </summary>
        public void ApplyEvent(MCode tmpthisinstance, MFSMEventInstance eventInstance)
        {
            API.DCObject.ApplyEvent(tmpthisinstance, eventInstance, dcc);
        }

        public System.Collections.Generic.IList<MCode> ListAvailableEvents(MCode tmpthisinstance)
        {
            return API.DCObject.ListAvailableEvents(tmpthisinstance, dcc);
        }

        /// <summary>
        /// The ids list is forwarded as given, order included.
        /// </summary>
        public void ReorderChildren(MCode tmpthisinstance, MCodeList ids)
        {
            API.DCObject.ReorderChildren(tmpthisinstance, ids, dcc);
        }

        /// <summary>
        /// The update methods each send a different data type for one object, and Transform also
        /// takes a position. UpdateIndexCard and UpdateIndexCardPart take the same MIndexCard type.
        /// </summary>
        public void Update(MCode tmpthisinstance, MDCObjectUpdateData data)
        {
            API.DCObject.Update(tmpthisinstance, data, dcc);
        }

        public void Transform(MCode tmpthisinstance, MDCObjectPosition position, MDCObjectTransformationData definition)
        {
            API.DCObject.Transform(tmpthisinstance, position, definition, dcc);
        }

        public void UpdateBaseProperties(MCode tmpthisinstance, MDCObjectBaseProperties props)
        {
            API.DCObject.UpdateBaseProperties(tmpthisinstance, props, dcc);
        }

        public void UpdateRetention(MCode tmpthisinstance, MDCObjectRetentionDataUpdate retentionData)
        {
            API.DCObject.UpdateRetention(tmpthisinstance, retentionData, dcc);
        }

        public void UpdateIndexCard(MCode tmpthisinstance, MIndexCard card)
        {
            API.DCObject.UpdateIndexCard(tmpthisinstance, card, dcc);
        }

        public void UpdateIndexCardPart(MCode tmpthisinstance, MIndexCard card)
        {
            API.DCObject.UpdateIndexCardPart(tmpthisinstance, card, dcc);
        }

        public void UpdateSecurity(MCode tmpthisinstance, MDCObjectSecurityDataUpdate securityUpdate)
        {
            API.DCObject.UpdateSecurity(tmpthisinstance, securityUpdate, dcc);
        }

        /// <summary>
        /// Both note adders return an MCode, the same type as the id taken by DownloadGraphicalNote
        /// and DeleteNote. UpdateGraphicalNote takes no id argument.
        /// </summary>
        public MCode AddTextualNote(MCode tmpthisinstance, MDCObjectTextualNoteCreateData data)
        {
            return API.DCObject.AddTextualNote(tmpthisinstance, data, dcc);
        }

        public MCode AddGraphicalNote(MCode tmpthisinstance, MDCObjectGraphicalNoteCreateData data)
        {
            return API.DCObject.AddGraphicalNote(tmpthisinstance, data, dcc);
        }

        public void UpdateGraphicalNote(MCode tmpthisinstance, MDCObjectGraphicalNoteUpdateData data)
        {
            API.DCObject.UpdateGraphicalNote(tmpthisinstance, data, dcc);
        }

        public MDCObjectNoteFullInfo DownloadGraphicalNote(MCode tmpthisinstance, MCode id)
        {
            return API.DCObject.DownloadGraphicalNote(tmpthisinstance, id, dcc);
        }

        public void DeleteNote(MCode tmpthisinstance, MCode id)
        {
            API.DCObject.DeleteNote(tmpthisinstance, id, dcc);
        }

        public System.Collections.Generic.IList<MDCObjectFullLinkInfo> GetFullLinkInfos(MCode tmpthisinstance)
        {
            return API.DCObject.GetFullLinkInfos(tmpthisinstance, dcc);
        }

        /// <summary>
        /// AddLink and DeleteLink take the same target and category pair, forwarded in that order.
        /// </summary>
        public void AddLink(MCode tmpthisinstance, MCode target, MCode category)
        {
            API.DCObject.AddLink(tmpthisinstance, target, category, dcc);
        }

        public void DeleteLink(MCode tmpthisinstance, MCode target, MCode category)
        {
            API.DCObject.DeleteLink(tmpthisinstance, target, category, dcc);
        }

        public void MarkAsRead(MCode tmpthisinstance)
        {
            API.DCObject.MarkAsRead(tmpthisinstance, dcc);
        }

        public void AskFullTextReindexing(MCode tmpthisinstance)
        {
            API.DCObject.AskFullTextReindexing(tmpthisinstance, dcc);
        }

        public void AskRenditionRecomputation(MCode tmpthisinstance)
        {
            API.DCObject.AskRenditionRecomputation(tmpthisinstance, dcc);
        }

        /// <summary>
        /// AddVersion and ReplaceVersion return an MCode, which matches the version parameter of
        /// DeleteVersion and DownloadVersion. Renditions below follow the same shape.
        /// </summary>
        public MCode AddVersion(MCode tmpthisinstance, MDCObjectVersionCreateData data)
        {
            return API.DCObject.AddVersion(tmpthisinstance, data, dcc);
        }

        public MCode ReplaceVersion(MCode tmpthisinstance, MDCObjectVersionReplaceData data)
        {
            return API.DCObject.ReplaceVersion(tmpthisinstance, data, dcc);
        }

        public void DeleteVersion(MCode tmpthisinstance, MCode version)
        {
            API.DCObject.DeleteVersion(tmpthisinstance, version, dcc);
        }

        public MDCObjectFullVersionInfo DownloadVersion(MCode tmpthisinstance, MCode version)
        {
            return API.DCObject.DownloadVersion(tmpthisinstance, version, dcc);
        }

        public MCode SetRendition(MCode tmpthisinstance, MDCObjectRenditionCreateData data)
        {
            return API.DCObject.SetRendition(tmpthisinstance, data, dcc);
        }

        public void DeleteRendition(MCode tmpthisinstance, MCode rendition)
        {
            API.DCObject.DeleteRendition(tmpthisinstance, rendition, dcc);
        }

        public MDCObjectFullRenditionInfo DownloadRendition(MCode tmpthisinstance, MCode rendition)
        {
            return API.DCObject.DownloadRendition(tmpthisinstance, rendition, dcc);
        }

        /// <summary>
        /// The user is given explicitly as a code, alongside the object code.
        /// </summary>
        public void Subscribe(MCode tmpthisinstance, MCode user)
        {
            API.DCObject.Subscribe(tmpthisinstance, user, dcc);
        }

        public void Unsubscribe(MCode tmpthisinstance, MCode user)
        {
            API.DCObject.Unsubscribe(tmpthisinstance, user, dcc);
        }

        public MBool IsSubscriber(MCode tmpthisinstance, MCode user)
        {
            return API.DCObject.IsSubscriber(tmpthisinstance, user, dcc);
        }

        /// <summary>
        /// Like the Ask methods above, these take only the object code and return nothing.
        /// </summary>
        public void AskLTATransfer(MCode tmpthisinstance)
        {
            API.DCObject.AskLTATransfer(tmpthisinstance, dcc);
        }

        public void AskLTACheck(MCode tmpthisinstance)
        {
            API.DCObject.AskLTACheck(tmpthisinstance, dcc);
        }

        public void Replace(MCode tmpthisinstance, MCode replacement)
        {
            API.DCObject.Replace(tmpthisinstance, replacement, dcc);
        }
    }
}
