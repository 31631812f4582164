/*
 * Declares the main object contract. It covers fixed entry points, creation at an
 * MDCObjectPosition and searching, then loading, and finally operations on a single object.
 * Searches come in two families, unified criteria and path criteria. Each family returns results
 * at five detail levels (Id, ShortInfo, IndexCardInfo, Info, FullInfo). Loaders mirror the last
 * four levels. Every member from Reserve to the end takes the target object's code as
 * tmpthisinstance first.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IDCObjectService : IService
    {
        /// <summary>
        /// These three take no argument and each return one MCode.
        /// </summary>
        MCode GetRoot();
        MCode GetHome();
        MCode GetPredefinedSavedQueries();
        /// <summary>
        /// Takes the same position and create-data types as Create and returns MDCObjectCreateData,
        /// so its result has the right type to pass on to Create.
        /// </summary>
        MDCObjectCreateData PrepareCreate(MDCObjectPosition position, MDCObjectCreateData definition);
        MCode Create(MDCObjectPosition position, MDCObjectCreateData definition);
        /// <summary>
        /// The cut and merge variants add a source object code and their own options to the
        /// ordinary Create arguments.
        /// </summary>
        MCode CreateBasedOnCut(MDCObjectPosition position, MDCObjectCreateData definition, MCode srcObject, MDCObjectCutOptions cutOptions);
        MCode CreateBasedOnMerge(MDCObjectPosition position, MDCObjectCreateData definition, MCode srcObject, MDCObjectMergeOptions mergeOptions);
        /// <summary>
        /// Uses the same MDCObjectUnifiedSearchCriteria as the five unified searches that follow.
        /// </summary>
        MInteger Count(MDCObjectUnifiedSearchCriteria criteria);
        MDCObjectSearchResultsId SearchId(MDCObjectUnifiedSearchCriteria criteria);
        MDCObjectSearchResultsShortInfo SearchShortInfo(MDCObjectUnifiedSearchCriteria criteria);
        MDCObjectSearchResultsIndexCardInfo SearchIndexCardInfo(MDCObjectUnifiedSearchCriteria criteria);
        MDCObjectSearchResultsInfo Search(MDCObjectUnifiedSearchCriteria criteria);
        MDCObjectSearchResultsFullInfo SearchFullInfo(MDCObjectUnifiedSearchCriteria criteria);

        /// <summary>
        /// Mirrors the five unified searches with MDCObjectPathSearchCriteria, returning the same
        /// result types level by level.
        /// </summary>
        MDCObjectSearchResultsId SearchPathId(MDCObjectPathSearchCriteria criteria);
        MDCObjectSearchResultsShortInfo SearchPathShortInfo(MDCObjectPathSearchCriteria criteria);
        MDCObjectSearchResultsIndexCardInfo SearchPathIndexCardInfo(MDCObjectPathSearchCriteria criteria);
        MDCObjectSearchResultsInfo SearchPathInfo(MDCObjectPathSearchCriteria criteria);
        MDCObjectSearchResultsFullInfo SearchPathFullInfo(MDCObjectPathSearchCriteria criteria);
        /// <summary>
        /// These three return plain lists of info objects rather than the MDCObjectSearchResults
        /// wrappers.
        /// </summary>
        IList<MDCObjectShortInfo> SearchShortInfoOfAncestors(MCode startChild);
        IList<MDCObjectShortInfo> SearchShortInfoFromString(MString text);
        IList<MDCObjectFullInfo> SearchFullInfoFromString(MString text);
        /// <summary>
        /// Takes one field and returns string values. SearchGroupTree takes a list of fields and
        /// returns tree nodes.
        /// </summary>
        IList<MString> SearchPossibleGroupValues(MDCObjectUnifiedSearchCriteria criteria, MCode field);
        IList<MGroupTreeNode> SearchGroupTree(MDCObjectUnifiedSearchCriteria criteria, MCodeList fields);
        /// <summary>
        /// Takes the code of a replaced object. Replace, at the end of this interface, takes a
        /// replacement code.
        /// </summary>
        IList<MCode> SearchIdOfReplacements(MCode replacedObject);

        /// <summary>
        /// Load returns the Info level. There is no loader for the Id level.
        /// </summary>
        MDCObjectInfo Load(MCode code);
        MDCObjectShortInfo LoadShortInfo(MCode code);
        MDCObjectIndexCardInfo LoadIndexCardInfo(MCode code);
        MDCObjectFullInfo LoadFullInfo(MCode code);
        /// <summary>
        /// Both return a list of codes. ResolvePath takes an MDCObjectPath, while CreatePath takes
        /// MDCObjectPathCreateData.
        /// </summary>
        IList<MCode> ResolvePath(MDCObjectPath path);
        IList<MCode> CreatePath(MDCObjectPathCreateData path);
        /// <summary>
        /// IDCObjectTypeService has a method with the same name, which takes
        /// MDCObjectTypeCreateData as its context instead.
        /// </summary>
        MIndexModelInfo UpdateIndexModelBasedOnContext(MIndexModelInfo indexCard, MDCObjectCreateData context);
        /// <summary>
        /// Takes LTA identifiers, not an object code. The transfer and check requests near the end
        /// take tmpthisinstance.
        /// </summary>
        void AskLTARestore(MLTAID ltaId, MLTATransferID transferId);
        MString EvaluateExpression(MString expression, MIndexModelFieldInfo fieldInfo);

        MViewerScriptResult CallViewerScript(MDCObjectInfo objectInfo);

        void Reserve(MCode tmpthisinstance);
        void Unreserve(MCode tmpthisinstance);
        /// <summary>
        /// Copy returns an MCode, while Move returns nothing. Both take a destination position.
        /// </summary>
        MCode Copy(MCode tmpthisinstance, MDCObjectPosition position);
        void Move(MCode tmpthisinstance, MDCObjectPosition position);
        /// <summary>
        /// Four deletion forms: a logical pair, plain Delete, and PrivilegeDelete, which also
        /// requires MDCObjectPrivilegeDeleteData.
        /// </summary>
        void LogicalDelete(MCode tmpthisinstance);
        void LogicalUndelete(MCode tmpthisinstance);
        void Delete(MCode tmpthisinstance);
        void PrivilegeDelete(MCode tmpthisinstance, MDCObjectPrivilegeDeleteData reason);
        /// <summary>
        /// ApplyEvent takes an MFSMEventInstance. ListAvailableEvents returns event codes for the
        /// same object.
        /// </summary>
        void ApplyEvent(MCode tmpthisinstance, MFSMEventInstance eventInstance);
        IList<MCode> ListAvailableEvents(MCode tmpthisinstance);
        void ReorderChildren(MCode tmpthisinstance, MCodeList ids);
        void Update(MCode tmpthisinstance, MDCObjectUpdateData data);
        void Transform(MCode tmpthisinstance, MDCObjectPosition position, MDCObjectTransformationData definition);
        void UpdateBaseProperties(MCode tmpthisinstance, MDCObjectBaseProperties props);
        void UpdateRetention(MCode tmpthisinstance, MDCObjectRetentionDataUpdate retentionData);
        /// <summary>
        /// Both take an MIndexCard. They differ only by name.
        /// </summary>
        void UpdateIndexCard(MCode tmpthisinstance, MIndexCard card);
        void UpdateIndexCardPart(MCode tmpthisinstance, MIndexCard card);
        void UpdateSecurity(MCode tmpthisinstance, MDCObjectSecurityDataUpdate securityUpdate);
        /// <summary>
        /// Both add calls return an MCode of the same type that DownloadGraphicalNote and
        /// DeleteNote take as id.
        /// </summary>
        MCode AddTextualNote(MCode tmpthisinstance, MDCObjectTextualNoteCreateData data);
        MCode AddGraphicalNote(MCode tmpthisinstance, MDCObjectGraphicalNoteCreateData data);
        void UpdateGraphicalNote(MCode tmpthisinstance, MDCObjectGraphicalNoteUpdateData data);
        MDCObjectNoteFullInfo DownloadGraphicalNote(MCode tmpthisinstance, MCode id);
        void DeleteNote(MCode tmpthisinstance, MCode id);
        IList<MDCObjectFullLinkInfo> GetFullLinkInfos(MCode tmpthisinstance);
        /// <summary>
        /// Add and delete identify a link by the pair of target code and category code.
        /// </summary>
        void AddLink(MCode tmpthisinstance, MCode target, MCode category);
        void DeleteLink(MCode tmpthisinstance, MCode target, MCode category);
        void MarkAsRead(MCode tmpthisinstance);
        void AskFullTextReindexing(MCode tmpthisinstance);
        void AskRenditionRecomputation(MCode tmpthisinstance);
        /// <summary>
        /// AddVersion and ReplaceVersion return an MCode, the same type DeleteVersion and
        /// DownloadVersion take as version.
        /// </summary>
        MCode AddVersion(MCode tmpthisinstance, MDCObjectVersionCreateData data);
        MCode ReplaceVersion(MCode tmpthisinstance, MDCObjectVersionReplaceData data);
        void DeleteVersion(MCode tmpthisinstance, MCode version);
        MDCObjectFullVersionInfo DownloadVersion(MCode tmpthisinstance, MCode version);
        /// <summary>
        /// Returns an MCode, the same type DeleteRendition and DownloadRendition take.
        /// </summary>
        MCode SetRendition(MCode tmpthisinstance, MDCObjectRenditionCreateData data);
        void DeleteRendition(MCode tmpthisinstance, MCode rendition);
        MDCObjectFullRenditionInfo DownloadRendition(MCode tmpthisinstance, MCode rendition);
        /// <summary>
        /// Subscription calls take a user code, so they can name a user other than the caller.
        /// </summary>
        void Subscribe(MCode tmpthisinstance, MCode user);
        void Unsubscribe(MCode tmpthisinstance, MCode user);
        MBool IsSubscriber(MCode tmpthisinstance, MCode user);
        void AskLTATransfer(MCode tmpthisinstance);
        void AskLTACheck(MCode tmpthisinstance);
        void Replace(MCode tmpthisinstance, MCode replacement);
	}
}
